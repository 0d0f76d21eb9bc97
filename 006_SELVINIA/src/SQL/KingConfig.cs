/*
 * Maps one row of the KingConfig table to a LINQ to SQL entity that reports its own changes. Every
 * column has a private field and a public property. A setter does nothing when the new value
 * equals the stored one. Otherwise it runs a partial Changing hook, raises PropertyChanging,
 * stores the value, raises PropertyChanged with the property's name and runs a partial Changed
 * hook. Each Column attribute names its field as Storage, so LINQ to SQL fills and reads the
 * fields directly and loading a row runs no setter, hook or event. No property reads or adjusts
 * another, and no setter checks length, range or format itself, so such rules rest on the partial
 * hooks, on callers or on the database at SubmitChanges.
 */
namespace SQL
{
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="KingConfig")]
	public partial class KingConfig : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// One instance is shared by every KingConfig and every property. SendPropertyChanging
		/// always passes it, and its property name is empty, so a PropertyChanging listener learns
		/// only that some column of this row is about to change, not which one. Reusing it saves an
		/// allocation on each set. PropertyChanged, by contrast, gets a new args object carrying
		/// the real name each time.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		/// <summary>
		/// Backing field of the identity key. The Column attribute names it as Storage, so LINQ to
		/// SQL reads and writes _ID itself when loading a row and when copying the
		/// database-assigned key back after an insert. Those writes bypass the ID setter, its hooks
		/// and its events.
		/// </summary>
		private long _ID;
		
		/// <summary>
		/// Each field from here on backs exactly one mapped property. Reference-type fields start
		/// as null in a new instance, and LINQ to SQL writes a null field to the database as NULL.
		/// </summary>
		private string _AdministratieCode;
		
		/// <summary>
		/// Bit columns that allow NULL are held as Nullable&lt;bool&gt;, which gives three stored
		/// states: null for NULL, false for 0 and true for 1.
		/// </summary>
		private System.Nullable<bool> _Actief;
		
		private string _LocatiePDFScanBestanden;
		
		private string _KingDagboekCode;
		
		private string _LocatieJournaalpostenXML;
		
		private string _BestandsnaamJournaalImportbestand;
		
		private System.Nullable<bool> _BTWHulprekeningCrediteur;
		
		private string _LocatieDigitaalArchiefXML;
		
		private string _BestandsnaamDigitaalArchiefImportbestand;

		private string _KingJobNummerJournaalposten;

		private string _KingJobNummerDigitaalArchief;

		private string _KingDigitaalArchiefCode;
		
		private string _LocatieKingjobexe;
		
		private string _KingJobFoutlogJournaal;
		
		private string _KingJobFoutlogDigitaalArchief;
		
		private string _CustomDescription;
		
		private string _CustomPaymentDescription;
		
		private string _CustomBoekingsgangDescription;
		
		private System.Nullable<bool> _HandleArchive;
		
		private string _SetMiscCreditor;
		
		private System.Nullable<bool> _UseSystemDate;
		
		private string _CustomJournalRowDescription;
		
		private System.Nullable<bool> _SetDefaultTegenrekening;
		
		private string _DefaultTegenrekening;
		
		private string _ArchiefstukOpmerkingveld;
		
		private System.Nullable<bool> _ImportInProgress;
		
		private string _CustomDev;
		
		private string _CustomDev_PDFLocation1;
		
		private string _CustomDev_XMLLocation1;
		
		private string _KingDagboekCodeVerkoopfacturen;
		
		private string _LocatiePDFScanBestandenVerkoopfacturen;
		
		private string _DefaultMiscCreditorSalesInvoice;
		
		private System.Nullable<bool> _SetDefaultTegenrekeningSalesInvoice;
		
		private string _DefaultTegenrekeningSalesInvoice;
		
		private System.Nullable<bool> _ProcessSalesInvoices;

		private string _KingDigitaalArchiefsoortCodeSalesInvoice;

		private string _KingJobNumberExportCreditors;
		
		private string _KingJobFoutLogCreditors;
		
		private string _KingJobNumberExportDebtors;
		
		private string _KingJobFoutLogDebtors;
		
		private System.Nullable<bool> _AllowNewRelations;
		
		private string _LocationNewCreditorXML;
		
		private string _BestandsnaamCreditorExportbestand;
		
		private string _LocationNewDebtorXML;
		
		private string _BestandsnaamDebtorExportbestand;
		
		/// <summary>
		/// Nullable&lt;long&gt; for a BigInt column that allows NULL. BigInt and long share the
		/// same range, so every long value fits, and null stays a state distinct from 0.
		/// </summary>
		private System.Nullable<long> _LastInvoiceID;
		
		private System.Nullable<bool> _isDefault;
		
		private System.Nullable<bool> _useCustomConfig;
		
		private System.Nullable<bool> _AllowBlockInvoices;
		
		private string _KingWebserviceLocation;
		
		private System.Nullable<long> _LastSalesInvoiceID;
		
		private string _AdmiDescription;
		
		private System.Nullable<bool> _UseMiscCreditor;
		
		private System.Nullable<bool> _MovePDFToArchive;
		
		private System.Nullable<bool> _CheckCreditorFromList;
		
		private System.Nullable<bool> _UseMiscCreditorSalesInvoice;
		
		private System.Nullable<bool> _CheckCreditorFromListSalesInvoice;
		
		private string _PDFScanArchiveLocationSalesInvoice;
		
		/// <summary>
		/// Nullable&lt;int&gt; for an Int column. Like the other value-type fields here, it starts
		/// as null in a new instance, not as 0.
		/// </summary>
		private System.Nullable<int> _DBVersion;
		
		private System.Nullable<bool> _isEnabled;
		private string _KingJobNumberExportLedgers;

		private string _KingJobFoutLogLedgers;

		private string _LocationNewLedgerXML;

		private string _BestandsnaamLedgerExportbestand;

		private System.Nullable<int> _WorkflowMaxDays;

		private System.Nullable<bool> _WorkflowOverruleStatus;

		private System.Nullable<bool> _WorkflowKeepBlockWhenApproved;

		private System.Nullable<bool> _EnableWorkflow;
		
		private System.Nullable<bool> _ExportAsOneBG;
		
		private System.Nullable<bool> _ManualItemNumber;
		
		private string _ManualItemNumberDescription;
		
		private System.Nullable<bool> _ManualItemNumberSalesInvoices;
		
		private string _ManualItemNumberDescriptionSalesInvoices;
		
		private System.Nullable<bool> _ManualItemNumberISExternalInvoiceID;
		
		private System.Nullable<bool> _SalesInvoiceStripKingNumber;
		
		private System.Nullable<bool> _NoneVATCompany;

		private string _ArchiveJobNumber;

		private string _JournalJobNumber;

		private string _CreditorJobNumber;

		private string _DebtorJobNumber;

		private string _LedgerJobNumber;

		private string _KingWebservicePort;

		private System.Nullable<bool> _ProcessPaymentDiscounts;

		private string _PaymentDiscountDefaultDescription;

		private System.Nullable<bool> _ProcessGAccounts;

		private string _GAccountVRName;

		private string _GAccountDefaultDescription;
		
		private System.Nullable<bool> _SplitRowsVATIncluded;
		
		private System.Nullable<bool> _SplitRowsVATIncludedSalesInvoices;
		
		private System.Nullable<bool> _EnableWorkflowTemporaryPDFLocation;
		
		private string _WorkflowTemporaryPDFLocation;
		private string _GAccountPercentageVRName;
		
		private System.Nullable<bool> _CalcPaymentDiscountOnTaxIncluded;
		
		/// <summary>
		/// Nullable DateTime for a SQL Server datetime column, which covers only the years 1753 to
		/// 9999 and keeps time in steps of about 3.33 ms. DateTime.MinValue, year 1, lies outside
		/// that range, and a time read back can differ in its last milliseconds from the one set.
		/// </summary>
		private System.Nullable<System.DateTime> _LastInvoicePortalSync;
		
		private System.Nullable<bool> _ProcessUBLInvoices;
		
		private string _UBLInvoiceLocation;
		
		private string _UBLSalesInvoiceLocation;
		
		private string _PortalInvoiceHotFolderLocation;
		
		private string _PortalSalesInvoiceHotFolderLocation;
		
		private string _PortalInternetbankingLocation;
		
		private string _InvoiceSharingUser;
		
		private string _InvoiceSharingPassword;
		
		private string _InvoiceSharingApiKey;
		
		private string _StoreCoveUser;
		
		private string _StoreCovePassword;
		
		private string _StoreCoveApiKey;
		
		private string _Go2UBLKvK;
		
		private string _Go2UBLAccount;
		
		private string _Go2UBLPassword;
		
		private System.Nullable<long> _LastUBLInvoiceID;
		
		private System.Nullable<long> _LastUBLSalesInvoiceID;
		
		private System.Nullable<bool> _EnableOrderMatching;
		
		private System.Nullable<bool> _EnableProjectMatching;
		
		private string _ProjectMatchingLedgernumber;
		
		private string _ProjectMatchingLedgernumberSalesInvoice;
		
		private string _WorkflowCommentRequired;
		
		private System.Nullable<bool> _HideReferenceWhenBookingMade;
		
		private System.Nullable<bool> _WarehouseDifferenceNotAllowed;
		
		/// <summary>
		/// The only decimal field. Its column is Decimal(4,2), far narrower than the range
		/// System.Decimal itself can hold.
		/// </summary>
		private System.Nullable<decimal> _WarehouseDifferenceLimit;

		private System.Nullable<bool> _WarehouseEnterQuantities;
		
		private string _WebserviceVersion;
		
		private string _WebserviceProtocol;
		
		private string _PasswordOsp;
		
		private string _PasswordTest;
		
		private string _TempPDFLocationSELVINIAServer;
		
		private System.Nullable<bool> _AllowedToForwardInvoice;
		
		private System.Nullable<bool> _ShowWorkflowRemarks;
		
		private System.Nullable<bool> _EditInvoiceInKing;
		
		private System.Nullable<bool> _EditApproversInDashboard;
		
		private System.Nullable<bool> _SkipZeroSplitRow;
		
		private System.Nullable<bool> _RequireMinimumOneApprover;
		
		private System.Nullable<bool> _ApproverCanAccessDashboard;
		
		private string _PasswordRemoveInvoice;
		
		private string _WarehouseKingDagboekCode;
		
		private System.Nullable<int> _WarehouseReceiptMonths;
		
		private string _CustomDev_AdmiCode;
		
		private string _CustomDev_VRBuyingLedgerNumber;
		
		private System.Nullable<bool> _ExportInDateOrder;

		private string _PaymentCreditReductionDefaultDescription;

		private System.Nullable<bool> _UseWarehouseReceiptDate;

		private System.Nullable<bool> _WarehouseReceiptNumberInDescription;
		
		private System.Nullable<bool> _WarnForRequiredFields;
		
		private System.Nullable<bool> _WarnForIBANRequired;
		
		private System.Nullable<bool> _WarnForVATRequired;
		
		private System.Nullable<bool> _WarnForCompanyRequired;
		
		private System.Nullable<bool> _HideInvoiceBookingDateField;

		private System.Nullable<bool> _HideInvoiceCostBookingDateField;

		private string _PriceDiffLedgerNumber;

		private System.Nullable<bool> _AnonimizeLogging;

		private System.Nullable<System.DateTime> _ImportStartDateTime;

		private string _ProjectMutationJobNumber;

		private string _ProjectKingDagboekCode;

		private System.Nullable<bool> _EnableProjectMutations;

		#region Extensibility Method Definitions
		/// <summary>
		/// LINQ to SQL calls OnLoaded after it has filled the fields of an instance read from the
		/// database. It is the first point where loaded values are present, since OnCreated runs
		/// from the constructor before any field is filled.
		/// </summary>
		partial void OnLoaded();
		/// <summary>
		/// LINQ to SQL calls OnValidate during SubmitChanges with the pending ChangeAction, such as
		/// Insert, Update or Delete. An implementation that throws stops the submit, which makes
		/// this the one hook that can check several columns together.
		/// </summary>
		partial void OnValidate(System.Data.Linq.ChangeAction action);
		/// <summary>
		/// Called from the constructor for every instance, whether it is built by code or by LINQ
		/// to SQL while loading a row.
		/// </summary>
		partial void OnCreated();
		/// <summary>
		/// Each Changing hook gets the proposed value before the field changes. A void partial
		/// method cannot hand back another value, but throwing from it leaves the field unchanged
		/// and raises neither event.
		/// </summary>
		partial void OnIDChanging(long value);
		/// <summary>
		/// Each Changed hook runs after the field is stored and PropertyChanged has been raised, so
		/// inside the hook the property already returns the new value.
		/// </summary>
		partial void OnIDChanged();
		/// <summary>
		/// When no other declaration of the class gives a hook a body, the language removes the
		/// call together with the evaluation of its argument, so unimplemented hooks cost nothing
		/// at run time.
		/// </summary>
		partial void OnAdministratieCodeChanging(string value);
		partial void OnAdministratieCodeChanged();
		/// <summary>
		/// Hooks for Nullable&lt;bool&gt; columns receive null when a caller clears the column, so
		/// an implementation has to test HasValue before using Value.
		/// </summary>
		partial void OnActiefChanging(System.Nullable<bool> value);
		partial void OnActiefChanged();
		partial void OnLocatiePDFScanBestandenChanging(string value);
		partial void OnLocatiePDFScanBestandenChanged();
		partial void OnKingDagboekCodeChanging(string value);
		partial void OnKingDagboekCodeChanged();
		partial void OnLocatieJournaalpostenXMLChanging(string value);
		partial void OnLocatieJournaalpostenXMLChanged();
		partial void OnBestandsnaamJournaalImportbestandChanging(string value);
		partial void OnBestandsnaamJournaalImportbestandChanged();
		partial void OnBTWHulprekeningCrediteurChanging(System.Nullable<bool> value);
		partial void OnBTWHulprekeningCrediteurChanged();
		partial void OnLocatieDigitaalArchiefXMLChanging(string value);
		partial void OnLocatieDigitaalArchiefXMLChanged();
		partial void OnBestandsnaamDigitaalArchiefImportbestandChanging(string value);
		partial void OnBestandsnaamDigitaalArchiefImportbestandChanged();
		/// <summary>
		/// These two hooks are spelled Journalposten, with one a fewer than the property
		/// KingJobNummerJournaalposten. Its setter calls exactly these names, so a hook written
		/// under the property's spelling is never called.
		/// </summary>
		partial void OnKingJobNummerJournalpostenChanging(string value);
		partial void OnKingJobNummerJournalpostenChanged();
		partial void OnKingJobNummerDigitaalArchiefChanging(string value);
		partial void OnKingJobNummerDigitaalArchiefChanged();
		partial void OnKingDigitaalArchiefCodeChanging(string value);
		partial void OnKingDigitaalArchiefCodeChanged();
		partial void OnLocatieKingjobexeChanging(string value);
		partial void OnLocatieKingjobexeChanged();
		partial void OnKingJobFoutlogJournaalChanging(string value);
		partial void OnKingJobFoutlogJournaalChanged();
		partial void OnKingJobFoutlogDigitaalArchiefChanging(string value);
		partial void OnKingJobFoutlogDigitaalArchiefChanged();
		partial void OnCustomDescriptionChanging(string value);
		partial void OnCustomDescriptionChanged();
		partial void OnCustomPaymentDescriptionChanging(string value);
		partial void OnCustomPaymentDescriptionChanged();
		partial void OnCustomBoekingsgangDescriptionChanging(string value);
		partial void OnCustomBoekingsgangDescriptionChanged();
		partial void OnHandleArchiveChanging(System.Nullable<bool> value);
		partial void OnHandleArchiveChanged();
		partial void OnSetMiscCreditorChanging(string value);
		partial void OnSetMiscCreditorChanged();
		partial void OnUseSystemDateChanging(System.Nullable<bool> value);
		partial void OnUseSystemDateChanged();
		partial void OnCustomJournalRowDescriptionChanging(string value);
		partial void OnCustomJournalRowDescriptionChanged();
		partial void OnSetDefaultTegenrekeningChanging(System.Nullable<bool> value);
		partial void OnSetDefaultTegenrekeningChanged();
		partial void OnDefaultTegenrekeningChanging(string value);
		partial void OnDefaultTegenrekeningChanged();
		partial void OnArchiefstukOpmerkingveldChanging(string value);
		partial void OnArchiefstukOpmerkingveldChanged();
		partial void OnImportInProgressChanging(System.Nullable<bool> value);
		partial void OnImportInProgressChanged();
		partial void OnCustomDevChanging(string value);
		partial void OnCustomDevChanged();
		partial void OnCustomDev_PDFLocation1Changing(string value);
		partial void OnCustomDev_PDFLocation1Changed();
		partial void OnCustomDev_XMLLocation1Changing(string value);
		partial void OnCustomDev_XMLLocation1Changed();
		partial void OnKingDagboekCodeVerkoopfacturenChanging(string value);
		partial void OnKingDagboekCodeVerkoopfacturenChanged();
		partial void OnLocatiePDFScanBestandenVerkoopfacturenChanging(string value);
		partial void OnLocatiePDFScanBestandenVerkoopfacturenChanged();
		partial void OnDefaultMiscCreditorSalesInvoiceChanging(string value);
		partial void OnDefaultMiscCreditorSalesInvoiceChanged();
		partial void OnSetDefaultTegenrekeningSalesInvoiceChanging(System.Nullable<bool> value);
		partial void OnSetDefaultTegenrekeningSalesInvoiceChanged();
		partial void OnDefaultTegenrekeningSalesInvoiceChanging(string value);
		partial void OnDefaultTegenrekeningSalesInvoiceChanged();
		partial void OnProcessSalesInvoicesChanging(System.Nullable<bool> value);
		partial void OnProcessSalesInvoicesChanged();
		partial void OnKingDigitaalArchiefsoortCodeSalesInvoiceChanging(string value);
		partial void OnKingDigitaalArchiefsoortCodeSalesInvoiceChanged();
		partial void OnKingJobNumberExportCreditorsChanging(string value);
		partial void OnKingJobNumberExportCreditorsChanged();
		partial void OnKingJobFoutLogCreditorsChanging(string value);
		partial void OnKingJobFoutLogCreditorsChanged();
		partial void OnKingJobNumberExportDebtorsChanging(string value);
		partial void OnKingJobNumberExportDebtorsChanged();
		partial void OnKingJobFoutLogDebtorsChanging(string value);
		partial void OnKingJobFoutLogDebtorsChanged();
		partial void OnAllowNewRelationsChanging(System.Nullable<bool> value);
		partial void OnAllowNewRelationsChanged();
		partial void OnLocationNewCreditorXMLChanging(string value);
		partial void OnLocationNewCreditorXMLChanged();
		partial void OnBestandsnaamCreditorExportbestandChanging(string value);
		partial void OnBestandsnaamCreditorExportbestandChanged();
		partial void OnLocationNewDebtorXMLChanging(string value);
		partial void OnLocationNewDebtorXMLChanged();
		partial void OnBestandsnaamDebtorExportbestandChanging(string value);
		partial void OnBestandsnaamDebtorExportbestandChanged();
		partial void OnLastInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastInvoiceIDChanged();
		/// <summary>
		/// Hook names follow the property's own casing, so the lower-case property isDefault gets
		/// OnisDefaultChanging and OnisDefaultChanged. The same holds for useCustomConfig and
		/// isEnabled.
		/// </summary>
		partial void OnisDefaultChanging(System.Nullable<bool> value);
		partial void OnisDefaultChanged();
		partial void OnuseCustomConfigChanging(System.Nullable<bool> value);
		partial void OnuseCustomConfigChanged();
		partial void OnAllowBlockInvoicesChanging(System.Nullable<bool> value);
		partial void OnAllowBlockInvoicesChanged();
		partial void OnKingWebserviceLocationChanging(string value);
		partial void OnKingWebserviceLocationChanged();
		partial void OnLastSalesInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastSalesInvoiceIDChanged();
		partial void OnAdmiDescriptionChanging(string value);
		partial void OnAdmiDescriptionChanged();
		partial void OnUseMiscCreditorChanging(System.Nullable<bool> value);
		partial void OnUseMiscCreditorChanged();
		partial void OnMovePDFToArchiveChanging(System.Nullable<bool> value);
		partial void OnMovePDFToArchiveChanged();
		partial void OnCheckCreditorFromListChanging(System.Nullable<bool> value);
		partial void OnCheckCreditorFromListChanged();
		partial void OnUseMiscCreditorSalesInvoiceChanging(System.Nullable<bool> value);
		partial void OnUseMiscCreditorSalesInvoiceChanged();
		partial void OnCheckCreditorFromListSalesInvoiceChanging(System.Nullable<bool> value);
		partial void OnCheckCreditorFromListSalesInvoiceChanged();
		partial void OnPDFScanArchiveLocationSalesInvoiceChanging(string value);
		partial void OnPDFScanArchiveLocationSalesInvoiceChanged();
		partial void OnDBVersionChanging(System.Nullable<int> value);
		partial void OnDBVersionChanged();
		partial void OnisEnabledChanging(System.Nullable<bool> value);
		partial void OnisEnabledChanged();
		partial void OnKingJobNumberExportLedgersChanging(string value);
		partial void OnKingJobNumberExportLedgersChanged();
		partial void OnKingJobFoutLogLedgersChanging(string value);
		partial void OnKingJobFoutLogLedgersChanged();
		partial void OnLocationNewLedgerXMLChanging(string value);
		partial void OnLocationNewLedgerXMLChanged();
		partial void OnBestandsnaamLedgerExportbestandChanging(string value);
		partial void OnBestandsnaamLedgerExportbestandChanged();
		partial void OnWorkflowMaxDaysChanging(System.Nullable<int> value);
		partial void OnWorkflowMaxDaysChanged();
		partial void OnWorkflowOverruleStatusChanging(System.Nullable<bool> value);
		partial void OnWorkflowOverruleStatusChanged();
		partial void OnWorkflowKeepBlockWhenApprovedChanging(System.Nullable<bool> value);
		partial void OnWorkflowKeepBlockWhenApprovedChanged();
		partial void OnEnableWorkflowChanging(System.Nullable<bool> value);
		partial void OnEnableWorkflowChanged();
		partial void OnExportAsOneBGChanging(System.Nullable<bool> value);
		partial void OnExportAsOneBGChanged();
		partial void OnManualItemNumberChanging(System.Nullable<bool> value);
		partial void OnManualItemNumberChanged();
		partial void OnManualItemNumberDescriptionChanging(string value);
		partial void OnManualItemNumberDescriptionChanged();
		partial void OnManualItemNumberSalesInvoicesChanging(System.Nullable<bool> value);
		partial void OnManualItemNumberSalesInvoicesChanged();
		partial void OnManualItemNumberDescriptionSalesInvoicesChanging(string value);
		partial void OnManualItemNumberDescriptionSalesInvoicesChanged();
		partial void OnManualItemNumberISExternalInvoiceIDChanging(System.Nullable<bool> value);
		partial void OnManualItemNumberISExternalInvoiceIDChanged();
		partial void OnSalesInvoiceStripKingNumberChanging(System.Nullable<bool> value);
		partial void OnSalesInvoiceStripKingNumberChanged();
		partial void OnNoneVATCompanyChanging(System.Nullable<bool> value);
		partial void OnNoneVATCompanyChanged();
		partial void OnArchiveJobNumberChanging(string value);
		partial void OnArchiveJobNumberChanged();
		partial void OnJournalJobNumberChanging(string value);
		partial void OnJournalJobNumberChanged();
		partial void OnCreditorJobNumberChanging(string value);
		partial void OnCreditorJobNumberChanged();
		partial void OnDebtorJobNumberChanging(string value);
		partial void OnDebtorJobNumberChanged();
		partial void OnLedgerJobNumberChanging(string value);
		partial void OnLedgerJobNumberChanged();
		partial void OnKingWebservicePortChanging(string value);
		partial void OnKingWebservicePortChanged();
		partial void OnProcessPaymentDiscountsChanging(System.Nullable<bool> value);
		partial void OnProcessPaymentDiscountsChanged();
		partial void OnPaymentDiscountDefaultDescriptionChanging(string value);
		partial void OnPaymentDiscountDefaultDescriptionChanged();
		partial void OnProcessGAccountsChanging(System.Nullable<bool> value);
		partial void OnProcessGAccountsChanged();
		partial void OnGAccountVRNameChanging(string value);
		partial void OnGAccountVRNameChanged();
		partial void OnGAccountDefaultDescriptionChanging(string value);
		partial void OnGAccountDefaultDescriptionChanged();
		partial void OnSplitRowsVATIncludedChanging(System.Nullable<bool> value);
		partial void OnSplitRowsVATIncludedChanged();
		partial void OnSplitRowsVATIncludedSalesInvoicesChanging(System.Nullable<bool> value);
		partial void OnSplitRowsVATIncludedSalesInvoicesChanged();
		partial void OnEnableWorkflowTemporaryPDFLocationChanging(System.Nullable<bool> value);
		partial void OnEnableWorkflowTemporaryPDFLocationChanged();
		partial void OnWorkflowTemporaryPDFLocationChanging(string value);
		partial void OnWorkflowTemporaryPDFLocationChanged();
		partial void OnGAccountPercentageVRNameChanging(string value);
		partial void OnGAccountPercentageVRNameChanged();
		partial void OnCalcPaymentDiscountOnTaxIncludedChanging(System.Nullable<bool> value);
		partial void OnCalcPaymentDiscountOnTaxIncludedChanged();
		partial void OnLastInvoicePortalSyncChanging(System.Nullable<System.DateTime> value);
		partial void OnLastInvoicePortalSyncChanged();
		partial void OnProcessUBLInvoicesChanging(System.Nullable<bool> value);
		partial void OnProcessUBLInvoicesChanged();
		partial void OnUBLInvoiceLocationChanging(string value);
		partial void OnUBLInvoiceLocationChanged();
		partial void OnUBLSalesInvoiceLocationChanging(string value);
		partial void OnUBLSalesInvoiceLocationChanged();
		partial void OnPortalInvoiceHotFolderLocationChanging(string value);
		partial void OnPortalInvoiceHotFolderLocationChanged();
		partial void OnPortalSalesInvoiceHotFolderLocationChanging(string value);
		partial void OnPortalSalesInvoiceHotFolderLocationChanged();
		partial void OnPortalInternetbankingLocationChanging(string value);
		partial void OnPortalInternetbankingLocationChanged();
		partial void OnInvoiceSharingUserChanging(string value);
		partial void OnInvoiceSharingUserChanged();
		partial void OnInvoiceSharingPasswordChanging(string value);
		partial void OnInvoiceSharingPasswordChanged();
		partial void OnInvoiceSharingApiKeyChanging(string value);
		partial void OnInvoiceSharingApiKeyChanged();
		partial void OnStoreCoveUserChanging(string value);
		partial void OnStoreCoveUserChanged();
		partial void OnStoreCovePasswordChanging(string value);
		partial void OnStoreCovePasswordChanged();
		partial void OnStoreCoveApiKeyChanging(string value);
		partial void OnStoreCoveApiKeyChanged();
		partial void OnGo2UBLKvKChanging(string value);
		partial void OnGo2UBLKvKChanged();
		partial void OnGo2UBLAccountChanging(string value);
		partial void OnGo2UBLAccountChanged();
		partial void OnGo2UBLPasswordChanging(string value);
		partial void OnGo2UBLPasswordChanged();
		partial void OnLastUBLInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastUBLInvoiceIDChanged();
		partial void OnLastUBLSalesInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastUBLSalesInvoiceIDChanged();
		partial void OnEnableOrderMatchingChanging(System.Nullable<bool> value);
		partial void OnEnableOrderMatchingChanged();
		partial void OnEnableProjectMatchingChanging(System.Nullable<bool> value);
		partial void OnEnableProjectMatchingChanged();
		partial void OnProjectMatchingLedgernumberChanging(string value);
		partial void OnProjectMatchingLedgernumberChanged();
		partial void OnProjectMatchingLedgernumberSalesInvoiceChanging(string value);
		partial void OnProjectMatchingLedgernumberSalesInvoiceChanged();
		partial void OnWorkflowCommentRequiredChanging(string value);
		partial void OnWorkflowCommentRequiredChanged();
		partial void OnHideReferenceWhenBookingMadeChanging(System.Nullable<bool> value);
		partial void OnHideReferenceWhenBookingMadeChanged();
		partial void OnWarehouseDifferenceNotAllowedChanging(System.Nullable<bool> value);
		partial void OnWarehouseDifferenceNotAllowedChanged();
		/// <summary>
		/// Receives the raw decimal before it is stored. An implementation that throws here keeps a
		/// value such as 150, which the Decimal(4,2) column cannot hold, out of the field
		/// altogether.
		/// </summary>
		partial void OnWarehouseDifferenceLimitChanging(System.Nullable<decimal> value);
		partial void OnWarehouseDifferenceLimitChanged();
		partial void OnWarehouseEnterQuantitiesChanging(System.Nullable<bool> value);
		partial void OnWarehouseEnterQuantitiesChanged();
		partial void OnWebserviceVersionChanging(string value);
		partial void OnWebserviceVersionChanged();
		partial void OnWebserviceProtocolChanging(string value);
		partial void OnWebserviceProtocolChanged();
		partial void OnPasswordOspChanging(string value);
		partial void OnPasswordOspChanged();
		partial void OnPasswordTestChanging(string value);
		partial void OnPasswordTestChanged();
		partial void OnTempPDFLocationSELVINIAServerChanging(string value);
		partial void OnTempPDFLocationSELVINIAServerChanged();
		partial void OnAllowedToForwardInvoiceChanging(System.Nullable<bool> value);
		partial void OnAllowedToForwardInvoiceChanged();
		partial void OnShowWorkflowRemarksChanging(System.Nullable<bool> value);
		partial void OnShowWorkflowRemarksChanged();
		partial void OnEditInvoiceInKingChanging(System.Nullable<bool> value);
		partial void OnEditInvoiceInKingChanged();
		partial void OnEditApproversInDashboardChanging(System.Nullable<bool> value);
		partial void OnEditApproversInDashboardChanged();
		partial void OnSkipZeroSplitRowChanging(System.Nullable<bool> value);
		partial void OnSkipZeroSplitRowChanged();
		partial void OnRequireMinimumOneApproverChanging(System.Nullable<bool> value);
		partial void OnRequireMinimumOneApproverChanged();
		partial void OnApproverCanAccessDashboardChanging(System.Nullable<bool> value);
		partial void OnApproverCanAccessDashboardChanged();
		partial void OnPasswordRemoveInvoiceChanging(string value);
		partial void OnPasswordRemoveInvoiceChanged();
		partial void OnWarehouseKingDagboekCodeChanging(string value);
		partial void OnWarehouseKingDagboekCodeChanged();
		partial void OnWarehouseReceiptMonthsChanging(System.Nullable<int> value);
		partial void OnWarehouseReceiptMonthsChanged();
		partial void OnCustomDev_AdmiCodeChanging(string value);
		partial void OnCustomDev_AdmiCodeChanged();
		partial void OnCustomDev_VRBuyingLedgerNumberChanging(string value);
		partial void OnCustomDev_VRBuyingLedgerNumberChanged();
		partial void OnExportInDateOrderChanging(System.Nullable<bool> value);
		partial void OnExportInDateOrderChanged();
		partial void OnPaymentCreditReductionDefaultDescriptionChanging(string value);
		partial void OnPaymentCreditReductionDefaultDescriptionChanged();
		partial void OnUseWarehouseReceiptDateChanging(System.Nullable<bool> value);
		partial void OnUseWarehouseReceiptDateChanged();
		partial void OnWarehouseReceiptNumberInDescriptionChanging(System.Nullable<bool> value);
		partial void OnWarehouseReceiptNumberInDescriptionChanged();
		partial void OnWarnForRequiredFieldsChanging(System.Nullable<bool> value);
		partial void OnWarnForRequiredFieldsChanged();
		partial void OnWarnForIBANRequiredChanging(System.Nullable<bool> value);
		partial void OnWarnForIBANRequiredChanged();
		partial void OnWarnForVATRequiredChanging(System.Nullable<bool> value);
		partial void OnWarnForVATRequiredChanged();
		partial void OnWarnForCompanyRequiredChanging(System.Nullable<bool> value);
		partial void OnWarnForCompanyRequiredChanged();
		partial void OnHideInvoiceBookingDateFieldChanging(System.Nullable<bool> value);
		partial void OnHideInvoiceBookingDateFieldChanged();
		partial void OnHideInvoiceCostBookingDateFieldChanging(System.Nullable<bool> value);
		partial void OnHideInvoiceCostBookingDateFieldChanged();
		partial void OnPriceDiffLedgerNumberChanging(string value);
		partial void OnPriceDiffLedgerNumberChanged();
		partial void OnAnonimizeLoggingChanging(System.Nullable<bool> value);
		partial void OnAnonimizeLoggingChanged();
		partial void OnImportStartDateTimeChanging(System.Nullable<System.DateTime> value);
		partial void OnImportStartDateTimeChanged();
		/// <summary>
		/// The hooks for the ProjectMutationJobNumber property drop the word Job from their names.
		/// Its setter calls OnProjectMutationNumberChanging and OnProjectMutationNumberChanged, so
		/// implementations must use those names.
		/// </summary>
		partial void OnProjectMutationNumberChanging(string value);
		partial void OnProjectMutationNumberChanged();
		partial void OnProjectKingDagboekCodeChanging(string value);
		partial void OnProjectKingDagboekCodeChanged();
		partial void OnEnableProjectMutationsChanging(System.Nullable<bool> value);
		partial void OnEnableProjectMutationsChanged();
		#endregion
		
		/// <summary>
		/// Only runs OnCreated. Every field keeps its type default, so strings and nullable columns
		/// start as null, and ID stays 0 until the database assigns the key on insert.
		/// </summary>
		public KingConfig()
			{
				OnCreated();
			}
		
		/// <summary>
		/// Primary key mapped to an identity column. IsDbGenerated makes LINQ to SQL leave ID out
		/// of the INSERT and let the database choose it. AutoSync.OnInsert makes it read the new
		/// value back after the insert, so a new instance shows 0 here until SubmitChanges
		/// succeeds.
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
					// Comparing first means that assigning the value already held does nothing at
					// all. With ID at 5, setting 5 again calls no hook and raises no event, so
					// repeated assignments of unchanged values never mark the row as changed.
					if ((this._ID != value))
					{
						this.OnIDChanging(value);
						// PropertyChanging is raised while the field still holds the old value, so
						// a DataContext tracking this entity can keep that value as the original
						// for its UPDATE. Raising it after the assignment would hand the tracker
						// the new value instead.
						this.SendPropertyChanging();
						this._ID = value;
						// The string must equal the property name exactly. Listeners such as data
						// bindings match it against their own property names, so renaming a
						// property without changing this literal stops their refresh.
						this.SendPropertyChanged("ID");
						// Runs last, after listeners have already reacted to PropertyChanged.
						this.OnIDChanged();
					}
				}
			}
		
		/// <summary>
		/// The Column attribute gives no Name, so LINQ to SQL takes the column name from the
		/// property name. This holds for every property here, so renaming one also renames the
		/// database column it expects.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AdministratieCode", DbType="NVarChar(50)")]
		public string AdministratieCode
			{
				get
				{
					return this._AdministratieCode;
				}
				set
				{
					// String inequality compares contents ordinally. A different string object
					// holding the same text counts as no change, while a change of case, say abc
					// to ABC, counts as a change and raises both events.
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
		
		/// <summary>
		/// A Bit column without NOT NULL, hence Nullable&lt;bool&gt;. A newly constructed instance
		/// holds null here, not false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Actief", DbType="Bit")]
		public System.Nullable<bool> Actief
			{
				get
				{
					return this._Actief;
				}
				set
				{
					// Lifted inequality on Nullable<bool>: null to false and true to null are
					// changes that raise the events, while null to null and false to false are
					// not.
					if ((this._Actief != value))
					{
						this.OnActiefChanging(value);
						this.SendPropertyChanging();
						this._Actief = value;
						this.SendPropertyChanged("Actief");
						this.OnActiefChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the widest string width in this class. String.Length counts UTF-16 code
		/// units, the same unit NVarChar counts, so a Length of 200 fits. A 201-unit value passes
		/// this setter and is only refused when the database receives it.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocatiePDFScanBestanden", DbType="NVarChar(200)")]
		public string LocatiePDFScanBestanden
			{
				get
				{
					return this._LocatiePDFScanBestanden;
				}
				set
				{
					if ((this._LocatiePDFScanBestanden != value))
					{
						this.OnLocatiePDFScanBestandenChanging(value);
						this.SendPropertyChanging();
						this._LocatiePDFScanBestanden = value;
						this.SendPropertyChanged("LocatiePDFScanBestanden");
						this.OnLocatiePDFScanBestandenChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). Setting null over a stored code counts as a change, because != treats null
		/// as unequal to every string, and the next submit writes NULL to the column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingDagboekCode", DbType="NVarChar(50)")]
		public string KingDagboekCode
			{
				get
				{
					return this._KingDagboekCode;
				}
				set
				{
					if ((this._KingDagboekCode != value))
					{
						this.OnKingDagboekCodeChanging(value);
						this.SendPropertyChanging();
						this._KingDagboekCode = value;
						this.SendPropertyChanged("KingDagboekCode");
						this.OnKingDagboekCodeChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The value is stored exactly as given, with no trimming or case folding,
		/// so a trailing space makes a different value that raises the events and is saved with the
		/// space.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocatieJournaalpostenXML", DbType="NVarChar(200)")]
		public string LocatieJournaalpostenXML
			{
				get
				{
					return this._LocatieJournaalpostenXML;
				}
				set
				{
					if ((this._LocatieJournaalpostenXML != value))
					{
						this.OnLocatieJournaalpostenXMLChanging(value);
						this.SendPropertyChanging();
						this._LocatieJournaalpostenXML = value;
						this.SendPropertyChanged("LocatieJournaalpostenXML");
						this.OnLocatieJournaalpostenXMLChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), a quarter of the width of the 200-wide columns beside it. A 60-character
		/// value is accepted by this setter and only checked by the database.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BestandsnaamJournaalImportbestand", DbType="NVarChar(50)")]
		public string BestandsnaamJournaalImportbestand
			{
				get
				{
					return this._BestandsnaamJournaalImportbestand;
				}
				set
				{
					if ((this._BestandsnaamJournaalImportbestand != value))
					{
						this.OnBestandsnaamJournaalImportbestandChanging(value);
						this.SendPropertyChanging();
						this._BestandsnaamJournaalImportbestand = value;
						this.SendPropertyChanged("BestandsnaamJournaalImportbestand");
						this.OnBestandsnaamJournaalImportbestandChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. GetValueOrDefault() reads NULL as false, and a test written as
		/// BTWHulprekeningCrediteur == true is also false for NULL, so both readings count only a
		/// stored 1 as set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BTWHulprekeningCrediteur", DbType="Bit")]
		public System.Nullable<bool> BTWHulprekeningCrediteur
			{
				get
				{
					return this._BTWHulprekeningCrediteur;
				}
				set
				{
					if ((this._BTWHulprekeningCrediteur != value))
					{
						this.OnBTWHulprekeningCrediteurChanging(value);
						this.SendPropertyChanging();
						this._BTWHulprekeningCrediteur = value;
						this.SendPropertyChanged("BTWHulprekeningCrediteur");
						this.OnBTWHulprekeningCrediteurChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). Nothing here links it to BestandsnaamDigitaalArchiefImportbestand; either
		/// can change without the other, and each raises PropertyChanged only under its own name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocatieDigitaalArchiefXML", DbType="NVarChar(200)")]
		public string LocatieDigitaalArchiefXML
			{
				get
				{
					return this._LocatieDigitaalArchiefXML;
				}
				set
				{
					if ((this._LocatieDigitaalArchiefXML != value))
					{
						this.OnLocatieDigitaalArchiefXMLChanging(value);
						this.SendPropertyChanging();
						this._LocatieDigitaalArchiefXML = value;
						this.SendPropertyChanged("LocatieDigitaalArchiefXML");
						this.OnLocatieDigitaalArchiefXMLChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The setter does not inspect the text, so any value is stored as given,
		/// whatever characters it contains.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BestandsnaamDigitaalArchiefImportbestand", DbType="NVarChar(50)")]
		public string BestandsnaamDigitaalArchiefImportbestand
			{
				get
				{
					return this._BestandsnaamDigitaalArchiefImportbestand;
				}
				set
				{
					if ((this._BestandsnaamDigitaalArchiefImportbestand != value))
					{
						this.OnBestandsnaamDigitaalArchiefImportbestandChanging(value);
						this.SendPropertyChanging();
						this._BestandsnaamDigitaalArchiefImportbestand = value;
						this.SendPropertyChanged("BestandsnaamDigitaalArchiefImportbestand");
						this.OnBestandsnaamDigitaalArchiefImportbestandChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20). A 20-character value fits and a 21-character one does not, and the setter
		/// leaves that limit to the database.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobNummerJournaalposten", DbType="NVarChar(20)")]
		public string KingJobNummerJournaalposten
			{
				get
				{
					return this._KingJobNummerJournaalposten;
				}
				set
				{
					if ((this._KingJobNummerJournaalposten != value))
					{
						this.OnKingJobNummerJournalpostenChanging(value);
						this.SendPropertyChanging();
						this._KingJobNummerJournaalposten = value;
						this.SendPropertyChanged("KingJobNummerJournaalposten");
						this.OnKingJobNummerJournalpostenChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20), the width shared by all KingJobNummer and KingJobNumberExport columns. The
		/// properties mix the spellings Nummer and Number, so a search by name needs both to find
		/// every such column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobNummerDigitaalArchief", DbType="NVarChar(20)")]
		public string KingJobNummerDigitaalArchief
			{
				get
				{
					return this._KingJobNummerDigitaalArchief;
				}
				set
				{
					if ((this._KingJobNummerDigitaalArchief != value))
					{
						this.OnKingJobNummerDigitaalArchiefChanging(value);
						this.SendPropertyChanging();
						this._KingJobNummerDigitaalArchief = value;
						this.SendPropertyChanged("KingJobNummerDigitaalArchief");
						this.OnKingJobNummerDigitaalArchiefChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). KingDigitaalArchiefsoortCodeSalesInvoice further down is a separate column
		/// of the same width, and setting one leaves the other unchanged.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingDigitaalArchiefCode", DbType="NVarChar(50)")]
		public string KingDigitaalArchiefCode
			{
				get
				{
					return this._KingDigitaalArchiefCode;
				}
				set
				{
					if ((this._KingDigitaalArchiefCode != value))
					{
						this.OnKingDigitaalArchiefCodeChanging(value);
						this.SendPropertyChanging();
						this._KingDigitaalArchiefCode = value;
						this.SendPropertyChanged("KingDigitaalArchiefCode");
						this.OnKingDigitaalArchiefCodeChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The setter neither checks that the text names an existing file nor
		/// normalises it; it only compares and stores.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocatieKingjobexe", DbType="NVarChar(200)")]
		public string LocatieKingjobexe
			{
				get
				{
					return this._LocatieKingjobexe;
				}
				set
				{
					if ((this._LocatieKingjobexe != value))
					{
						this.OnLocatieKingjobexeChanging(value);
						this.SendPropertyChanging();
						this._LocatieKingjobexe = value;
						this.SendPropertyChanged("LocatieKingjobexe");
						this.OnLocatieKingjobexeChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). FoutlogJournaal uses a lower-case l where the Creditors, Debtors and
		/// Ledgers columns use FoutLog. The literal passed to SendPropertyChanged keeps each
		/// spelling, so name-matching listeners must use it as written.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobFoutlogJournaal", DbType="NVarChar(200)")]
		public string KingJobFoutlogJournaal
			{
				get
				{
					return this._KingJobFoutlogJournaal;
				}
				set
				{
					if ((this._KingJobFoutlogJournaal != value))
					{
						this.OnKingJobFoutlogJournaalChanging(value);
						this.SendPropertyChanging();
						this._KingJobFoutlogJournaal = value;
						this.SendPropertyChanged("KingJobFoutlogJournaal");
						this.OnKingJobFoutlogJournaalChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). Because unchanged assignments are skipped, copying all values onto this
		/// object again raises events only for columns whose text actually differs.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobFoutlogDigitaalArchief", DbType="NVarChar(200)")]
		public string KingJobFoutlogDigitaalArchief
			{
				get
				{
					return this._KingJobFoutlogDigitaalArchief;
				}
				set
				{
					if ((this._KingJobFoutlogDigitaalArchief != value))
					{
						this.OnKingJobFoutlogDigitaalArchiefChanging(value);
						this.SendPropertyChanging();
						this._KingJobFoutlogDigitaalArchief = value;
						this.SendPropertyChanged("KingJobFoutlogDigitaalArchief");
						this.OnKingJobFoutlogDigitaalArchiefChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). PropertyChanging for it carries an empty name, as with every column, so a
		/// listener that needs to know that this column changed has to use PropertyChanged, which
		/// names CustomDescription.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDescription", DbType="NVarChar(200)")]
		public string CustomDescription
			{
				get
				{
					return this._CustomDescription;
				}
				set
				{
					if ((this._CustomDescription != value))
					{
						this.OnCustomDescriptionChanging(value);
						this.SendPropertyChanging();
						this._CustomDescription = value;
						this.SendPropertyChanged("CustomDescription");
						this.OnCustomDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). If it is left unset on a new instance, it is inserted as NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomPaymentDescription", DbType="NVarChar(200)")]
		public string CustomPaymentDescription
			{
				get
				{
					return this._CustomPaymentDescription;
				}
				set
				{
					if ((this._CustomPaymentDescription != value))
					{
						this.OnCustomPaymentDescriptionChanging(value);
						this.SendPropertyChanging();
						this._CustomPaymentDescription = value;
						this.SendPropertyChanged("CustomPaymentDescription");
						this.OnCustomPaymentDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). Each description column has its own field, hooks and name literal, so no
		/// two of them share state or notifications.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomBoekingsgangDescription", DbType="NVarChar(200)")]
		public string CustomBoekingsgangDescription
			{
				get
				{
					return this._CustomBoekingsgangDescription;
				}
				set
				{
					if ((this._CustomBoekingsgangDescription != value))
					{
						this.OnCustomBoekingsgangDescriptionChanging(value);
						this.SendPropertyChanging();
						this._CustomBoekingsgangDescription = value;
						this.SendPropertyChanged("CustomBoekingsgangDescription");
						this.OnCustomBoekingsgangDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Reading HandleArchive.Value while the column is NULL throws
		/// InvalidOperationException, so a reader needs to check HasValue or use
		/// GetValueOrDefault().
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_HandleArchive", DbType="Bit")]
		public System.Nullable<bool> HandleArchive
			{
				get
				{
					return this._HandleArchive;
				}
				set
				{
					if ((this._HandleArchive != value))
					{
						this.OnHandleArchiveChanging(value);
						this.SendPropertyChanging();
						this._HandleArchive = value;
						this.SendPropertyChanged("HandleArchive");
						this.OnHandleArchiveChanged();
					}
				}
			}
		
		/// <summary>
		/// Despite the Set prefix this is a string column, NVarChar(20), not a Bit. The Bit
		/// UseMiscCreditor is a separate column, and neither setter touches the other.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetMiscCreditor", DbType="NVarChar(20)")]
		public string SetMiscCreditor
			{
				get
				{
					return this._SetMiscCreditor;
				}
				set
				{
					if ((this._SetMiscCreditor != value))
					{
						this.OnSetMiscCreditorChanging(value);
						this.SendPropertyChanging();
						this._SetMiscCreditor = value;
						this.SendPropertyChanged("SetMiscCreditor");
						this.OnSetMiscCreditorChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Going from true to null is a change: OnUseSystemDateChanging receives
		/// null, and the next submit writes NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UseSystemDate", DbType="Bit")]
		public System.Nullable<bool> UseSystemDate
			{
				get
				{
					return this._UseSystemDate;
				}
				set
				{
					if ((this._UseSystemDate != value))
					{
						this.OnUseSystemDateChanging(value);
						this.SendPropertyChanging();
						this._UseSystemDate = value;
						this.SendPropertyChanged("UseSystemDate");
						this.OnUseSystemDateChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The Changing hook receives the value exactly as the caller passed it,
		/// before any listener sees it.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomJournalRowDescription", DbType="NVarChar(200)")]
		public string CustomJournalRowDescription
			{
				get
				{
					return this._CustomJournalRowDescription;
				}
				set
				{
					if ((this._CustomJournalRowDescription != value))
					{
						this.OnCustomJournalRowDescriptionChanging(value);
						this.SendPropertyChanging();
						this._CustomJournalRowDescription = value;
						this.SendPropertyChanged("CustomJournalRowDescription");
						this.OnCustomJournalRowDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Bit paired by name with DefaultTegenrekening. The flag and the string are stored
		/// independently, so setting the flag to true neither requires nor fills the string.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetDefaultTegenrekening", DbType="Bit")]
		public System.Nullable<bool> SetDefaultTegenrekening
			{
				get
				{
					return this._SetDefaultTegenrekening;
				}
				set
				{
					if ((this._SetDefaultTegenrekening != value))
					{
						this.OnSetDefaultTegenrekeningChanging(value);
						this.SendPropertyChanging();
						this._SetDefaultTegenrekening = value;
						this.SendPropertyChanged("SetDefaultTegenrekening");
						this.OnSetDefaultTegenrekeningChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(28), a width shared only with DefaultTegenrekeningSalesInvoice, the two
		/// ProjectMatchingLedgernumber columns and PriceDiffLedgerNumber. Values of up to 28 UTF-16
		/// units fit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DefaultTegenrekening", DbType="NVarChar(28)")]
		public string DefaultTegenrekening
			{
				get
				{
					return this._DefaultTegenrekening;
				}
				set
				{
					if ((this._DefaultTegenrekening != value))
					{
						this.OnDefaultTegenrekeningChanging(value);
						this.SendPropertyChanging();
						this._DefaultTegenrekening = value;
						this.SendPropertyChanged("DefaultTegenrekening");
						this.OnDefaultTegenrekeningChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(40), a width no other column here uses. A 41-character value is left for the
		/// database to refuse.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ArchiefstukOpmerkingveld", DbType="NVarChar(40)")]
		public string ArchiefstukOpmerkingveld
			{
				get
				{
					return this._ArchiefstukOpmerkingveld;
				}
				set
				{
					if ((this._ArchiefstukOpmerkingveld != value))
					{
						this.OnArchiefstukOpmerkingveldChanging(value);
						this.SendPropertyChanging();
						this._ArchiefstukOpmerkingveld = value;
						this.SendPropertyChanged("ArchiefstukOpmerkingveld");
						this.OnArchiefstukOpmerkingveldChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit kept in the row itself, so a change made on this instance reaches other
		/// readers only after SubmitChanges and their own fresh read. Instances held by other
		/// DataContext objects keep their old value.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ImportInProgress", DbType="Bit")]
		public System.Nullable<bool> ImportInProgress
			{
				get
				{
					return this._ImportInProgress;
				}
				set
				{
					if ((this._ImportInProgress != value))
					{
						this.OnImportInProgressChanging(value);
						this.SendPropertyChanging();
						this._ImportInProgress = value;
						this.SendPropertyChanged("ImportInProgress");
						this.OnImportInProgressChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The CustomDev_ columns that follow are separate columns with their own
		/// widths: 200 for the two location columns and 50 for AdmiCode and VRBuyingLedgerNumber.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDev", DbType="NVarChar(50)")]
		public string CustomDev
			{
				get
				{
					return this._CustomDev;
				}
				set
				{
					if ((this._CustomDev != value))
					{
						this.OnCustomDevChanging(value);
						this.SendPropertyChanging();
						this._CustomDev = value;
						this.SendPropertyChanged("CustomDev");
						this.OnCustomDevChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The underscore and the trailing 1 belong to the property name, so they
		/// are also part of the column name LINQ to SQL maps to and of the literal sent to
		/// listeners.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDev_PDFLocation1", DbType="NVarChar(200)")]
		public string CustomDev_PDFLocation1
			{
				get
				{
					return this._CustomDev_PDFLocation1;
				}
				set
				{
					if ((this._CustomDev_PDFLocation1 != value))
					{
						this.OnCustomDev_PDFLocation1Changing(value);
						this.SendPropertyChanging();
						this._CustomDev_PDFLocation1 = value;
						this.SendPropertyChanged("CustomDev_PDFLocation1");
						this.OnCustomDev_PDFLocation1Changed();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). It is stored with the same compare, hook, notify, store, notify, hook
		/// sequence as the other columns and with no check on its content.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDev_XMLLocation1", DbType="NVarChar(200)")]
		public string CustomDev_XMLLocation1
			{
				get
				{
					return this._CustomDev_XMLLocation1;
				}
				set
				{
					if ((this._CustomDev_XMLLocation1 != value))
					{
						this.OnCustomDev_XMLLocation1Changing(value);
						this.SendPropertyChanging();
						this._CustomDev_XMLLocation1 = value;
						this.SendPropertyChanged("CustomDev_XMLLocation1");
						this.OnCustomDev_XMLLocation1Changed();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the same width as KingDagboekCode, WarehouseKingDagboekCode and
		/// ProjectKingDagboekCode, so a code that fits one of the four fits them all.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingDagboekCodeVerkoopfacturen", DbType="NVarChar(50)")]
		public string KingDagboekCodeVerkoopfacturen
			{
				get
				{
					return this._KingDagboekCodeVerkoopfacturen;
				}
				set
				{
					if ((this._KingDagboekCodeVerkoopfacturen != value))
					{
						this.OnKingDagboekCodeVerkoopfacturenChanging(value);
						this.SendPropertyChanging();
						this._KingDagboekCodeVerkoopfacturen = value;
						this.SendPropertyChanged("KingDagboekCodeVerkoopfacturen");
						this.OnKingDagboekCodeVerkoopfacturenChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the same width as LocatiePDFScanBestanden. The two are separate columns,
		/// and setting one leaves the other as it was.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocatiePDFScanBestandenVerkoopfacturen", DbType="NVarChar(200)")]
		public string LocatiePDFScanBestandenVerkoopfacturen
			{
				get
				{
					return this._LocatiePDFScanBestandenVerkoopfacturen;
				}
				set
				{
					if ((this._LocatiePDFScanBestandenVerkoopfacturen != value))
					{
						this.OnLocatiePDFScanBestandenVerkoopfacturenChanging(value);
						this.SendPropertyChanging();
						this._LocatiePDFScanBestandenVerkoopfacturen = value;
						this.SendPropertyChanged("LocatiePDFScanBestandenVerkoopfacturen");
						this.OnLocatiePDFScanBestandenVerkoopfacturenChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20), which is also the width of SetMiscCreditor, so a value that fits one fits
		/// the other.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DefaultMiscCreditorSalesInvoice", DbType="NVarChar(20)")]
		public string DefaultMiscCreditorSalesInvoice
			{
				get
				{
					return this._DefaultMiscCreditorSalesInvoice;
				}
				set
				{
					if ((this._DefaultMiscCreditorSalesInvoice != value))
					{
						this.OnDefaultMiscCreditorSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._DefaultMiscCreditorSalesInvoice = value;
						this.SendPropertyChanged("DefaultMiscCreditorSalesInvoice");
						this.OnDefaultMiscCreditorSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit independent of SetDefaultTegenrekening. NULL in one and 0 in the other are
		/// different stored states, although GetValueOrDefault() returns false for both.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetDefaultTegenrekeningSalesInvoice", DbType="Bit")]
		public System.Nullable<bool> SetDefaultTegenrekeningSalesInvoice
			{
				get
				{
					return this._SetDefaultTegenrekeningSalesInvoice;
				}
				set
				{
					if ((this._SetDefaultTegenrekeningSalesInvoice != value))
					{
						this.OnSetDefaultTegenrekeningSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._SetDefaultTegenrekeningSalesInvoice = value;
						this.SendPropertyChanged("SetDefaultTegenrekeningSalesInvoice");
						this.OnSetDefaultTegenrekeningSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(28) like DefaultTegenrekening: a 28-character value fits and a 29-character one
		/// does not.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DefaultTegenrekeningSalesInvoice", DbType="NVarChar(28)")]
		public string DefaultTegenrekeningSalesInvoice
			{
				get
				{
					return this._DefaultTegenrekeningSalesInvoice;
				}
				set
				{
					if ((this._DefaultTegenrekeningSalesInvoice != value))
					{
						this.OnDefaultTegenrekeningSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._DefaultTegenrekeningSalesInvoice = value;
						this.SendPropertyChanged("DefaultTegenrekeningSalesInvoice");
						this.OnDefaultTegenrekeningSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. The not operator on it also yields a Nullable&lt;bool&gt;, so if
		/// (!ProcessSalesInvoices) does not compile and the caller has to say how null is treated.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProcessSalesInvoices", DbType="Bit")]
		public System.Nullable<bool> ProcessSalesInvoices
			{
				get
				{
					return this._ProcessSalesInvoices;
				}
				set
				{
					if ((this._ProcessSalesInvoices != value))
					{
						this.OnProcessSalesInvoicesChanging(value);
						this.SendPropertyChanging();
						this._ProcessSalesInvoices = value;
						this.SendPropertyChanged("ProcessSalesInvoices");
						this.OnProcessSalesInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The setter makes no comparison with KingDigitaalArchiefCode, so the two
		/// codes may hold the same or different text.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingDigitaalArchiefsoortCodeSalesInvoice", DbType="NVarChar(50)")]
		public string KingDigitaalArchiefsoortCodeSalesInvoice
			{
				get
				{
					return this._KingDigitaalArchiefsoortCodeSalesInvoice;
				}
				set
				{
					if ((this._KingDigitaalArchiefsoortCodeSalesInvoice != value))
					{
						this.OnKingDigitaalArchiefsoortCodeSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._KingDigitaalArchiefsoortCodeSalesInvoice = value;
						this.SendPropertyChanged("KingDigitaalArchiefsoortCodeSalesInvoice");
						this.OnKingDigitaalArchiefsoortCodeSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20), spelled Number, whereas the journal and archive job columns use Nummer.
		/// The Creditors, Debtors and Ledgers export columns all share this width.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobNumberExportCreditors", DbType="NVarChar(20)")]
		public string KingJobNumberExportCreditors
			{
				get
				{
					return this._KingJobNumberExportCreditors;
				}
				set
				{
					if ((this._KingJobNumberExportCreditors != value))
					{
						this.OnKingJobNumberExportCreditorsChanging(value);
						this.SendPropertyChanging();
						this._KingJobNumberExportCreditors = value;
						this.SendPropertyChanged("KingJobNumberExportCreditors");
						this.OnKingJobNumberExportCreditorsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), with a capital L in FoutLog, which the name literal sent to listeners
		/// keeps.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobFoutLogCreditors", DbType="NVarChar(200)")]
		public string KingJobFoutLogCreditors
			{
				get
				{
					return this._KingJobFoutLogCreditors;
				}
				set
				{
					if ((this._KingJobFoutLogCreditors != value))
					{
						this.OnKingJobFoutLogCreditorsChanging(value);
						this.SendPropertyChanging();
						this._KingJobFoutLogCreditors = value;
						this.SendPropertyChanged("KingJobFoutLogCreditors");
						this.OnKingJobFoutLogCreditorsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20). Assigning the same text twice in a row raises the events only for the
		/// first assignment, since the second finds the values equal.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobNumberExportDebtors", DbType="NVarChar(20)")]
		public string KingJobNumberExportDebtors
			{
				get
				{
					return this._KingJobNumberExportDebtors;
				}
				set
				{
					if ((this._KingJobNumberExportDebtors != value))
					{
						this.OnKingJobNumberExportDebtorsChanging(value);
						this.SendPropertyChanging();
						this._KingJobNumberExportDebtors = value;
						this.SendPropertyChanged("KingJobNumberExportDebtors");
						this.OnKingJobNumberExportDebtorsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). Setting it to null is accepted, and the column is stored as NULL on
		/// submit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobFoutLogDebtors", DbType="NVarChar(200)")]
		public string KingJobFoutLogDebtors
			{
				get
				{
					return this._KingJobFoutLogDebtors;
				}
				set
				{
					if ((this._KingJobFoutLogDebtors != value))
					{
						this.OnKingJobFoutLogDebtorsChanging(value);
						this.SendPropertyChanging();
						this._KingJobFoutLogDebtors = value;
						this.SendPropertyChanged("KingJobFoutLogDebtors");
						this.OnKingJobFoutLogDebtorsChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. In a LINQ query, a filter AllowNewRelations == false matches rows holding
		/// 0 but not rows holding NULL, just as null == false is false in C#.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AllowNewRelations", DbType="Bit")]
		public System.Nullable<bool> AllowNewRelations
			{
				get
				{
					return this._AllowNewRelations;
				}
				set
				{
					if ((this._AllowNewRelations != value))
					{
						this.OnAllowNewRelationsChanging(value);
						this.SendPropertyChanging();
						this._AllowNewRelations = value;
						this.SendPropertyChanged("AllowNewRelations");
						this.OnAllowNewRelationsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The properties use both Location and Locatie for similar columns, so a
		/// search by name needs both spellings.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocationNewCreditorXML", DbType="NVarChar(200)")]
		public string LocationNewCreditorXML
			{
				get
				{
					return this._LocationNewCreditorXML;
				}
				set
				{
					if ((this._LocationNewCreditorXML != value))
					{
						this.OnLocationNewCreditorXMLChanging(value);
						this.SendPropertyChanging();
						this._LocationNewCreditorXML = value;
						this.SendPropertyChanged("LocationNewCreditorXML");
						this.OnLocationNewCreditorXMLChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). No format or extension is checked; the text is stored as given.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BestandsnaamCreditorExportbestand", DbType="NVarChar(50)")]
		public string BestandsnaamCreditorExportbestand
			{
				get
				{
					return this._BestandsnaamCreditorExportbestand;
				}
				set
				{
					if ((this._BestandsnaamCreditorExportbestand != value))
					{
						this.OnBestandsnaamCreditorExportbestandChanging(value);
						this.SendPropertyChanging();
						this._BestandsnaamCreditorExportbestand = value;
						this.SendPropertyChanged("BestandsnaamCreditorExportbestand");
						this.OnBestandsnaamCreditorExportbestandChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). It is independent of LocationNewCreditorXML and LocationNewLedgerXML,
		/// which have the same width.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocationNewDebtorXML", DbType="NVarChar(200)")]
		public string LocationNewDebtorXML
			{
				get
				{
					return this._LocationNewDebtorXML;
				}
				set
				{
					if ((this._LocationNewDebtorXML != value))
					{
						this.OnLocationNewDebtorXMLChanging(value);
						this.SendPropertyChanging();
						this._LocationNewDebtorXML = value;
						this.SendPropertyChanged("LocationNewDebtorXML");
						this.OnLocationNewDebtorXMLChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the width used by every Bestandsnaam column in this class.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BestandsnaamDebtorExportbestand", DbType="NVarChar(50)")]
		public string BestandsnaamDebtorExportbestand
			{
				get
				{
					return this._BestandsnaamDebtorExportbestand;
				}
				set
				{
					if ((this._BestandsnaamDebtorExportbestand != value))
					{
						this.OnBestandsnaamDebtorExportbestandChanging(value);
						this.SendPropertyChanging();
						this._BestandsnaamDebtorExportbestand = value;
						this.SendPropertyChanged("BestandsnaamDebtorExportbestand");
						this.OnBestandsnaamDebtorExportbestandChanged();
					}
				}
			}
		
		/// <summary>
		/// BigInt allowing NULL. The setter accepts any long or null, including negative numbers
		/// and values lower than the one held, since it tests only for inequality.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastInvoiceID
			{
				get
				{
					return this._LastInvoiceID;
				}
				set
				{
					if ((this._LastInvoiceID != value))
					{
						this.OnLastInvoiceIDChanging(value);
						this.SendPropertyChanging();
						this._LastInvoiceID = value;
						this.SendPropertyChanged("LastInvoiceID");
						this.OnLastInvoiceIDChanged();
					}
				}
			}
		
		/// <summary>
		/// Lower-case name, so the mapped column is isDefault and the literal sent to listeners
		/// begins with a lower-case i. The setter looks at no other KingConfig row.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isDefault", DbType="Bit")]
		public System.Nullable<bool> isDefault
			{
				get
				{
					return this._isDefault;
				}
				set
				{
					if ((this._isDefault != value))
					{
						this.OnisDefaultChanging(value);
						this.SendPropertyChanging();
						this._isDefault = value;
						this.SendPropertyChanged("isDefault");
						this.OnisDefaultChanged();
					}
				}
			}
		
		/// <summary>
		/// Lower-case Bit like isDefault. Null, false and true are stored exactly as assigned.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_useCustomConfig", DbType="Bit")]
		public System.Nullable<bool> useCustomConfig
			{
				get
				{
					return this._useCustomConfig;
				}
				set
				{
					if ((this._useCustomConfig != value))
					{
						this.OnuseCustomConfigChanging(value);
						this.SendPropertyChanging();
						this._useCustomConfig = value;
						this.SendPropertyChanged("useCustomConfig");
						this.OnuseCustomConfigChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Under three-valued logic, AllowBlockInvoices | other is true whenever
		/// either side is true, even if the other is null. With &amp;, a null side gives false when
		/// the other side is false and null otherwise.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AllowBlockInvoices", DbType="Bit")]
		public System.Nullable<bool> AllowBlockInvoices
			{
				get
				{
					return this._AllowBlockInvoices;
				}
				set
				{
					if ((this._AllowBlockInvoices != value))
					{
						this.OnAllowBlockInvoicesChanging(value);
						this.SendPropertyChanging();
						this._AllowBlockInvoices = value;
						this.SendPropertyChanged("AllowBlockInvoices");
						this.OnAllowBlockInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(100), the only 100-wide column. KingWebservicePort, WebserviceVersion and
		/// WebserviceProtocol are separate columns, and nothing here joins them into one value.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingWebserviceLocation", DbType="NVarChar(100)")]
		public string KingWebserviceLocation
			{
				get
				{
					return this._KingWebserviceLocation;
				}
				set
				{
					if ((this._KingWebserviceLocation != value))
					{
						this.OnKingWebserviceLocationChanging(value);
						this.SendPropertyChanging();
						this._KingWebserviceLocation = value;
						this.SendPropertyChanged("KingWebserviceLocation");
						this.OnKingWebserviceLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// BigInt allowing NULL. A new instance holds null, and lifted arithmetic keeps it null:
		/// LastSalesInvoiceID + 1 yields null, not 1.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastSalesInvoiceID
			{
				get
				{
					return this._LastSalesInvoiceID;
				}
				set
				{
					if ((this._LastSalesInvoiceID != value))
					{
						this.OnLastSalesInvoiceIDChanging(value);
						this.SendPropertyChanging();
						this._LastSalesInvoiceID = value;
						this.SendPropertyChanged("LastSalesInvoiceID");
						this.OnLastSalesInvoiceIDChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). Unlike AdministratieCode, which is 50 wide, this column takes up to 200
		/// UTF-16 units.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AdmiDescription", DbType="NVarChar(200)")]
		public string AdmiDescription
			{
				get
				{
					return this._AdmiDescription;
				}
				set
				{
					if ((this._AdmiDescription != value))
					{
						this.OnAdmiDescriptionChanging(value);
						this.SendPropertyChanging();
						this._AdmiDescription = value;
						this.SendPropertyChanged("AdmiDescription");
						this.OnAdmiDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. HasValue is false for NULL, so a reader can tell a flag that was never set
		/// from one explicitly set to false.
		/// </summary>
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
		
		/// <summary>
		/// Nullable Bit. Boxing a null value gives a null reference, so code that passes
		/// MovePDFToArchive as object must expect null rather than a boxed false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MovePDFToArchive", DbType="Bit")]
		public System.Nullable<bool> MovePDFToArchive
			{
				get
				{
					return this._MovePDFToArchive;
				}
				set
				{
					if ((this._MovePDFToArchive != value))
					{
						this.OnMovePDFToArchiveChanging(value);
						this.SendPropertyChanging();
						this._MovePDFToArchive = value;
						this.SendPropertyChanged("MovePDFToArchive");
						this.OnMovePDFToArchiveChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. A test written as CheckCreditorFromList != true holds for both false and
		/// NULL, the mirror of == true, which holds only for 1.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CheckCreditorFromList", DbType="Bit")]
		public System.Nullable<bool> CheckCreditorFromList
			{
				get
				{
					return this._CheckCreditorFromList;
				}
				set
				{
					if ((this._CheckCreditorFromList != value))
					{
						this.OnCheckCreditorFromListChanging(value);
						this.SendPropertyChanging();
						this._CheckCreditorFromList = value;
						this.SendPropertyChanged("CheckCreditorFromList");
						this.OnCheckCreditorFromListChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit separate from UseMiscCreditor. The pair can hold any combination of null,
		/// false and true.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UseMiscCreditorSalesInvoice", DbType="Bit")]
		public System.Nullable<bool> UseMiscCreditorSalesInvoice
			{
				get
				{
					return this._UseMiscCreditorSalesInvoice;
				}
				set
				{
					if ((this._UseMiscCreditorSalesInvoice != value))
					{
						this.OnUseMiscCreditorSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._UseMiscCreditorSalesInvoice = value;
						this.SendPropertyChanged("UseMiscCreditorSalesInvoice");
						this.OnUseMiscCreditorSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit separate from CheckCreditorFromList. Changing one raises events only under
		/// its own name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CheckCreditorFromListSalesInvoice", DbType="Bit")]
		public System.Nullable<bool> CheckCreditorFromListSalesInvoice
			{
				get
				{
					return this._CheckCreditorFromListSalesInvoice;
				}
				set
				{
					if ((this._CheckCreditorFromListSalesInvoice != value))
					{
						this.OnCheckCreditorFromListSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._CheckCreditorFromListSalesInvoice = value;
						this.SendPropertyChanged("CheckCreditorFromListSalesInvoice");
						this.OnCheckCreditorFromListSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). In this class it is unrelated to LocatiePDFScanBestandenVerkoopfacturen,
		/// which has the same width.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PDFScanArchiveLocationSalesInvoice", DbType="NVarChar(200)")]
		public string PDFScanArchiveLocationSalesInvoice
			{
				get
				{
					return this._PDFScanArchiveLocationSalesInvoice;
				}
				set
				{
					if ((this._PDFScanArchiveLocationSalesInvoice != value))
					{
						this.OnPDFScanArchiveLocationSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._PDFScanArchiveLocationSalesInvoice = value;
						this.SendPropertyChanged("PDFScanArchiveLocationSalesInvoice");
						this.OnPDFScanArchiveLocationSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// Int allowing NULL. Lifted comparisons return false when either side is null, so with the
		/// column NULL both DBVersion &lt; 5 and DBVersion &gt;= 5 are false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DBVersion", DbType="Int")]
		public System.Nullable<int> DBVersion
			{
				get
				{
					return this._DBVersion;
				}
				set
				{
					if ((this._DBVersion != value))
					{
						this.OnDBVersionChanging(value);
						this.SendPropertyChanging();
						this._DBVersion = value;
						this.SendPropertyChanged("DBVersion");
						this.OnDBVersionChanged();
					}
				}
			}
		
		/// <summary>
		/// Lower-case Bit. Setting it from null to false raises both events and marks the row
		/// changed, even though GetValueOrDefault() returned false before and after.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isEnabled", DbType="Bit")]
		public System.Nullable<bool> isEnabled
			{
				get
				{
					return this._isEnabled;
				}
				set
				{
					if ((this._isEnabled != value))
					{
						this.OnisEnabledChanging(value);
						this.SendPropertyChanging();
						this._isEnabled = value;
						this.SendPropertyChanged("isEnabled");
						this.OnisEnabledChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(20), the same width as the creditor and debtor export job columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobNumberExportLedgers", DbType="NVarChar(20)")]
		public string KingJobNumberExportLedgers
			{
				get
				{
					return this._KingJobNumberExportLedgers;
				}
				set
				{
					if ((this._KingJobNumberExportLedgers != value))
					{
						this.OnKingJobNumberExportLedgersChanging(value);
						this.SendPropertyChanging();
						this._KingJobNumberExportLedgers = value;
						this.SendPropertyChanged("KingJobNumberExportLedgers");
						this.OnKingJobNumberExportLedgersChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), with the same FoutLog casing as the creditor and debtor log columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingJobFoutLogLedgers", DbType="NVarChar(200)")]
		public string KingJobFoutLogLedgers
			{
				get
				{
					return this._KingJobFoutLogLedgers;
				}
				set
				{
					if ((this._KingJobFoutLogLedgers != value))
					{
						this.OnKingJobFoutLogLedgersChanging(value);
						this.SendPropertyChanging();
						this._KingJobFoutLogLedgers = value;
						this.SendPropertyChanged("KingJobFoutLogLedgers");
						this.OnKingJobFoutLogLedgersChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). It is stored as given, with no check that the text is a usable location.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LocationNewLedgerXML", DbType="NVarChar(200)")]
		public string LocationNewLedgerXML
			{
				get
				{
					return this._LocationNewLedgerXML;
				}
				set
				{
					if ((this._LocationNewLedgerXML != value))
					{
						this.OnLocationNewLedgerXMLChanging(value);
						this.SendPropertyChanging();
						this._LocationNewLedgerXML = value;
						this.SendPropertyChanged("LocationNewLedgerXML");
						this.OnLocationNewLedgerXMLChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The setter treats it as plain text, like the other Bestandsnaam columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BestandsnaamLedgerExportbestand", DbType="NVarChar(50)")]
		public string BestandsnaamLedgerExportbestand
			{
				get
				{
					return this._BestandsnaamLedgerExportbestand;
				}
				set
				{
					if ((this._BestandsnaamLedgerExportbestand != value))
					{
						this.OnBestandsnaamLedgerExportbestandChanging(value);
						this.SendPropertyChanging();
						this._BestandsnaamLedgerExportbestand = value;
						this.SendPropertyChanged("BestandsnaamLedgerExportbestand");
						this.OnBestandsnaamLedgerExportbestandChanged();
					}
				}
			}
		
		/// <summary>
		/// Int allowing NULL. The setter accepts zero and negative counts as readily as positive
		/// ones. For example, DateTime.AddDays(WorkflowMaxDays.GetValueOrDefault()) adds 0 days
		/// when the column is NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowMaxDays", DbType="Int")]
		public System.Nullable<int> WorkflowMaxDays
			{
				get
				{
					return this._WorkflowMaxDays;
				}
				set
				{
					if ((this._WorkflowMaxDays != value))
					{
						this.OnWorkflowMaxDaysChanging(value);
						this.SendPropertyChanging();
						this._WorkflowMaxDays = value;
						this.SendPropertyChanged("WorkflowMaxDays");
						this.OnWorkflowMaxDaysChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit stored independently of EnableWorkflow, so it keeps its value when
		/// EnableWorkflow is switched off.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowOverruleStatus", DbType="Bit")]
		public System.Nullable<bool> WorkflowOverruleStatus
			{
				get
				{
					return this._WorkflowOverruleStatus;
				}
				set
				{
					if ((this._WorkflowOverruleStatus != value))
					{
						this.OnWorkflowOverruleStatusChanging(value);
						this.SendPropertyChanging();
						this._WorkflowOverruleStatus = value;
						this.SendPropertyChanged("WorkflowOverruleStatus");
						this.OnWorkflowOverruleStatusChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Like WorkflowOverruleStatus, it keeps its stored value whatever
		/// EnableWorkflow holds.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowKeepBlockWhenApproved", DbType="Bit")]
		public System.Nullable<bool> WorkflowKeepBlockWhenApproved
			{
				get
				{
					return this._WorkflowKeepBlockWhenApproved;
				}
				set
				{
					if ((this._WorkflowKeepBlockWhenApproved != value))
					{
						this.OnWorkflowKeepBlockWhenApprovedChanging(value);
						this.SendPropertyChanging();
						this._WorkflowKeepBlockWhenApproved = value;
						this.SendPropertyChanged("WorkflowKeepBlockWhenApproved");
						this.OnWorkflowKeepBlockWhenApprovedChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Switching it to false leaves WorkflowMaxDays, the other Workflow columns
		/// and EnableWorkflowTemporaryPDFLocation as stored, since no setter here reaches another
		/// column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EnableWorkflow", DbType="Bit")]
		public System.Nullable<bool> EnableWorkflow
			{
				get
				{
					return this._EnableWorkflow;
				}
				set
				{
					if ((this._EnableWorkflow != value))
					{
						this.OnEnableWorkflowChanging(value);
						this.SendPropertyChanging();
						this._EnableWorkflow = value;
						this.SendPropertyChanged("EnableWorkflow");
						this.OnEnableWorkflowChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. A data binding to ExportAsOneBG is refreshed through PropertyChanged only
		/// when the value really changes, since equal assignments return early.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExportAsOneBG", DbType="Bit")]
		public System.Nullable<bool> ExportAsOneBG
			{
				get
				{
					return this._ExportAsOneBG;
				}
				set
				{
					if ((this._ExportAsOneBG != value))
					{
						this.OnExportAsOneBGChanging(value);
						this.SendPropertyChanging();
						this._ExportAsOneBG = value;
						this.SendPropertyChanged("ExportAsOneBG");
						this.OnExportAsOneBGChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit paired by name with ManualItemNumberDescription. The two are stored
		/// independently, so the description may hold text while the flag is false or NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManualItemNumber", DbType="Bit")]
		public System.Nullable<bool> ManualItemNumber
			{
				get
				{
					return this._ManualItemNumber;
				}
				set
				{
					if ((this._ManualItemNumber != value))
					{
						this.OnManualItemNumberChanging(value);
						this.SendPropertyChanging();
						this._ManualItemNumber = value;
						this.SendPropertyChanged("ManualItemNumber");
						this.OnManualItemNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(30), a width shared only with ManualItemNumberDescriptionSalesInvoices. A
		/// 31-character value does not fit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManualItemNumberDescription", DbType="NVarChar(30)")]
		public string ManualItemNumberDescription
			{
				get
				{
					return this._ManualItemNumberDescription;
				}
				set
				{
					if ((this._ManualItemNumberDescription != value))
					{
						this.OnManualItemNumberDescriptionChanging(value);
						this.SendPropertyChanging();
						this._ManualItemNumberDescription = value;
						this.SendPropertyChanged("ManualItemNumberDescription");
						this.OnManualItemNumberDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit for sales invoices, independent of ManualItemNumber.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManualItemNumberSalesInvoices", DbType="Bit")]
		public System.Nullable<bool> ManualItemNumberSalesInvoices
			{
				get
				{
					return this._ManualItemNumberSalesInvoices;
				}
				set
				{
					if ((this._ManualItemNumberSalesInvoices != value))
					{
						this.OnManualItemNumberSalesInvoicesChanging(value);
						this.SendPropertyChanging();
						this._ManualItemNumberSalesInvoices = value;
						this.SendPropertyChanged("ManualItemNumberSalesInvoices");
						this.OnManualItemNumberSalesInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(30), matching ManualItemNumberDescription.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManualItemNumberDescriptionSalesInvoices", DbType="NVarChar(30)")]
		public string ManualItemNumberDescriptionSalesInvoices
			{
				get
				{
					return this._ManualItemNumberDescriptionSalesInvoices;
				}
				set
				{
					if ((this._ManualItemNumberDescriptionSalesInvoices != value))
					{
						this.OnManualItemNumberDescriptionSalesInvoicesChanging(value);
						this.SendPropertyChanging();
						this._ManualItemNumberDescriptionSalesInvoices = value;
						this.SendPropertyChanged("ManualItemNumberDescriptionSalesInvoices");
						this.OnManualItemNumberDescriptionSalesInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. The capital IS is part of the property name and therefore of the column
		/// name and the name literal.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManualItemNumberISExternalInvoiceID", DbType="Bit")]
		public System.Nullable<bool> ManualItemNumberISExternalInvoiceID
			{
				get
				{
					return this._ManualItemNumberISExternalInvoiceID;
				}
				set
				{
					if ((this._ManualItemNumberISExternalInvoiceID != value))
					{
						this.OnManualItemNumberISExternalInvoiceIDChanging(value);
						this.SendPropertyChanging();
						this._ManualItemNumberISExternalInvoiceID = value;
						this.SendPropertyChanged("ManualItemNumberISExternalInvoiceID");
						this.OnManualItemNumberISExternalInvoiceIDChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. In a LINQ query a comparison with null translates to IS NULL, so
		/// SalesInvoiceStripKingNumber == null finds the rows where the column holds NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SalesInvoiceStripKingNumber", DbType="Bit")]
		public System.Nullable<bool> SalesInvoiceStripKingNumber
			{
				get
				{
					return this._SalesInvoiceStripKingNumber;
				}
				set
				{
					if ((this._SalesInvoiceStripKingNumber != value))
					{
						this.OnSalesInvoiceStripKingNumberChanging(value);
						this.SendPropertyChanging();
						this._SalesInvoiceStripKingNumber = value;
						this.SendPropertyChanged("SalesInvoiceStripKingNumber");
						this.OnSalesInvoiceStripKingNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Changing it does not adjust SplitRowsVATIncluded, WarnForVATRequired or
		/// any other column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoneVATCompany", DbType="Bit")]
		public System.Nullable<bool> NoneVATCompany
			{
				get
				{
					return this._NoneVATCompany;
				}
				set
				{
					if ((this._NoneVATCompany != value))
					{
						this.OnNoneVATCompanyChanging(value);
						this.SendPropertyChanging();
						this._NoneVATCompany = value;
						this.SendPropertyChanged("NoneVATCompany");
						this.OnNoneVATCompanyChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(3), the narrowest string width here: "001" fits and "1000" does not. The value
		/// stays text, so "01" and "1" are different values, and each assignment between them
		/// raises the events.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ArchiveJobNumber", DbType="NVarChar(3)")]
		public string ArchiveJobNumber
			{
				get
				{
					return this._ArchiveJobNumber;
				}
				set
				{
					if ((this._ArchiveJobNumber != value))
					{
						this.OnArchiveJobNumberChanging(value);
						this.SendPropertyChanging();
						this._ArchiveJobNumber = value;
						this.SendPropertyChanged("ArchiveJobNumber");
						this.OnArchiveJobNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(3) like ArchiveJobNumber, and separate from KingJobNummerJournaalposten, which
		/// is NVarChar(20).
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_JournalJobNumber", DbType="NVarChar(3)")]
		public string JournalJobNumber
			{
				get
				{
					return this._JournalJobNumber;
				}
				set
				{
					if ((this._JournalJobNumber != value))
					{
						this.OnJournalJobNumberChanging(value);
						this.SendPropertyChanging();
						this._JournalJobNumber = value;
						this.SendPropertyChanged("JournalJobNumber");
						this.OnJournalJobNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(3), separate from KingJobNumberExportCreditors, which is 20 wide.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreditorJobNumber", DbType="NVarChar(3)")]
		public string CreditorJobNumber
			{
				get
				{
					return this._CreditorJobNumber;
				}
				set
				{
					if ((this._CreditorJobNumber != value))
					{
						this.OnCreditorJobNumberChanging(value);
						this.SendPropertyChanging();
						this._CreditorJobNumber = value;
						this.SendPropertyChanged("CreditorJobNumber");
						this.OnCreditorJobNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(3), separate from KingJobNumberExportDebtors.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DebtorJobNumber", DbType="NVarChar(3)")]
		public string DebtorJobNumber
			{
				get
				{
					return this._DebtorJobNumber;
				}
				set
				{
					if ((this._DebtorJobNumber != value))
					{
						this.OnDebtorJobNumberChanging(value);
						this.SendPropertyChanging();
						this._DebtorJobNumber = value;
						this.SendPropertyChanged("DebtorJobNumber");
						this.OnDebtorJobNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(3), separate from KingJobNumberExportLedgers.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LedgerJobNumber", DbType="NVarChar(3)")]
		public string LedgerJobNumber
			{
				get
				{
					return this._LedgerJobNumber;
				}
				set
				{
					if ((this._LedgerJobNumber != value))
					{
						this.OnLedgerJobNumberChanging(value);
						this.SendPropertyChanging();
						this._LedgerJobNumber = value;
						this.SendPropertyChanged("LedgerJobNumber");
						this.OnLedgerJobNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(4) holding a port as text. Decimal port numbers 0 to 9999 fit, while a
		/// five-digit port such as 44300 does not, and the setter does not check that the text is
		/// numeric.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingWebservicePort", DbType="NVarChar(4)")]
		public string KingWebservicePort
			{
				get
				{
					return this._KingWebservicePort;
				}
				set
				{
					if ((this._KingWebservicePort != value))
					{
						this.OnKingWebservicePortChanging(value);
						this.SendPropertyChanging();
						this._KingWebservicePort = value;
						this.SendPropertyChanged("KingWebservicePort");
						this.OnKingWebservicePortChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. CalcPaymentDiscountOnTaxIncluded and PaymentDiscountDefaultDescription
		/// keep their values when it changes.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProcessPaymentDiscounts", DbType="Bit")]
		public System.Nullable<bool> ProcessPaymentDiscounts
			{
				get
				{
					return this._ProcessPaymentDiscounts;
				}
				set
				{
					if ((this._ProcessPaymentDiscounts != value))
					{
						this.OnProcessPaymentDiscountsChanging(value);
						this.SendPropertyChanging();
						this._ProcessPaymentDiscounts = value;
						this.SendPropertyChanged("ProcessPaymentDiscounts");
						this.OnProcessPaymentDiscountsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The setter stores it whether or not ProcessPaymentDiscounts is true.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PaymentDiscountDefaultDescription", DbType="NVarChar(200)")]
		public string PaymentDiscountDefaultDescription
			{
				get
				{
					return this._PaymentDiscountDefaultDescription;
				}
				set
				{
					if ((this._PaymentDiscountDefaultDescription != value))
					{
						this.OnPaymentDiscountDefaultDescriptionChanging(value);
						this.SendPropertyChanging();
						this._PaymentDiscountDefaultDescription = value;
						this.SendPropertyChanged("PaymentDiscountDefaultDescription");
						this.OnPaymentDiscountDefaultDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. GAccountVRName, GAccountPercentageVRName and GAccountDefaultDescription
		/// are stored independently of it.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProcessGAccounts", DbType="Bit")]
		public System.Nullable<bool> ProcessGAccounts
			{
				get
				{
					return this._ProcessGAccounts;
				}
				set
				{
					if ((this._ProcessGAccounts != value))
					{
						this.OnProcessGAccountsChanging(value);
						this.SendPropertyChanging();
						this._ProcessGAccounts = value;
						this.SendPropertyChanged("ProcessGAccounts");
						this.OnProcessGAccountsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the same width as GAccountPercentageVRName.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_GAccountVRName", DbType="NVarChar(50)")]
		public string GAccountVRName
			{
				get
				{
					return this._GAccountVRName;
				}
				set
				{
					if ((this._GAccountVRName != value))
					{
						this.OnGAccountVRNameChanging(value);
						this.SendPropertyChanging();
						this._GAccountVRName = value;
						this.SendPropertyChanged("GAccountVRName");
						this.OnGAccountVRNameChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the width of the other default-description columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_GAccountDefaultDescription", DbType="NVarChar(200)")]
		public string GAccountDefaultDescription
			{
				get
				{
					return this._GAccountDefaultDescription;
				}
				set
				{
					if ((this._GAccountDefaultDescription != value))
					{
						this.OnGAccountDefaultDescriptionChanging(value);
						this.SendPropertyChanging();
						this._GAccountDefaultDescription = value;
						this.SendPropertyChanged("GAccountDefaultDescription");
						this.OnGAccountDefaultDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Its SalesInvoices counterpart is a separate column, so the two can differ.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SplitRowsVATIncluded", DbType="Bit")]
		public System.Nullable<bool> SplitRowsVATIncluded
			{
				get
				{
					return this._SplitRowsVATIncluded;
				}
				set
				{
					if ((this._SplitRowsVATIncluded != value))
					{
						this.OnSplitRowsVATIncludedChanging(value);
						this.SendPropertyChanging();
						this._SplitRowsVATIncluded = value;
						this.SendPropertyChanged("SplitRowsVATIncluded");
						this.OnSplitRowsVATIncludedChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, the counterpart of SplitRowsVATIncluded. Each raises PropertyChanged only
		/// under its own name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SplitRowsVATIncludedSalesInvoices", DbType="Bit")]
		public System.Nullable<bool> SplitRowsVATIncludedSalesInvoices
			{
				get
				{
					return this._SplitRowsVATIncludedSalesInvoices;
				}
				set
				{
					if ((this._SplitRowsVATIncludedSalesInvoices != value))
					{
						this.OnSplitRowsVATIncludedSalesInvoicesChanging(value);
						this.SendPropertyChanging();
						this._SplitRowsVATIncludedSalesInvoices = value;
						this.SendPropertyChanged("SplitRowsVATIncludedSalesInvoices");
						this.OnSplitRowsVATIncludedSalesInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit paired by name with WorkflowTemporaryPDFLocation. Turning it on does not
		/// check that the location is set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EnableWorkflowTemporaryPDFLocation", DbType="Bit")]
		public System.Nullable<bool> EnableWorkflowTemporaryPDFLocation
			{
				get
				{
					return this._EnableWorkflowTemporaryPDFLocation;
				}
				set
				{
					if ((this._EnableWorkflowTemporaryPDFLocation != value))
					{
						this.OnEnableWorkflowTemporaryPDFLocationChanging(value);
						this.SendPropertyChanging();
						this._EnableWorkflowTemporaryPDFLocation = value;
						this.SendPropertyChanged("EnableWorkflowTemporaryPDFLocation");
						this.OnEnableWorkflowTemporaryPDFLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). It is stored even while EnableWorkflowTemporaryPDFLocation is false or
		/// NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowTemporaryPDFLocation", DbType="NVarChar(200)")]
		public string WorkflowTemporaryPDFLocation
			{
				get
				{
					return this._WorkflowTemporaryPDFLocation;
				}
				set
				{
					if ((this._WorkflowTemporaryPDFLocation != value))
					{
						this.OnWorkflowTemporaryPDFLocationChanging(value);
						this.SendPropertyChanging();
						this._WorkflowTemporaryPDFLocation = value;
						this.SendPropertyChanged("WorkflowTemporaryPDFLocation");
						this.OnWorkflowTemporaryPDFLocationChanged();
					}
				}
			}
		/// <summary>
		/// NVarChar(50), the same width as GAccountVRName, and mapped the same way, by property
		/// name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage = "_GAccountPercentageVRName", DbType = "NVarChar(50)")]
		public string GAccountPercentageVRName
		{
			get
			{
				return this._GAccountPercentageVRName;
			}
			set
			{
				if ((this._GAccountPercentageVRName != value))
				{
					this.OnGAccountPercentageVRNameChanging(value);
					this.SendPropertyChanging();
					this._GAccountPercentageVRName = value;
					this.SendPropertyChanged("GAccountPercentageVRName");
					this.OnGAccountPercentageVRNameChanged();
				}
			}
		}

		/// <summary>
		/// Nullable Bit separate from ProcessPaymentDiscounts, so it can be true while that flag is
		/// false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CalcPaymentDiscountOnTaxIncluded", DbType="Bit")]
		public System.Nullable<bool> CalcPaymentDiscountOnTaxIncluded
			{
				get
				{
					return this._CalcPaymentDiscountOnTaxIncluded;
				}
				set
				{
					if ((this._CalcPaymentDiscountOnTaxIncluded != value))
					{
						this.OnCalcPaymentDiscountOnTaxIncludedChanging(value);
						this.SendPropertyChanging();
						this._CalcPaymentDiscountOnTaxIncluded = value;
						this.SendPropertyChanged("CalcPaymentDiscountOnTaxIncluded");
						this.OnCalcPaymentDiscountOnTaxIncludedChanged();
					}
				}
			}
		
		/// <summary>
		/// DateTime column allowing NULL. DateTime equality compares only ticks and ignores Kind,
		/// so setting a value with the same ticks but a different Kind is no change and is not
		/// stored.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastInvoicePortalSync", DbType="DateTime")]
		public System.Nullable<System.DateTime> LastInvoicePortalSync
			{
				get
				{
					return this._LastInvoicePortalSync;
				}
				set
				{
					if ((this._LastInvoicePortalSync != value))
					{
						this.OnLastInvoicePortalSyncChanging(value);
						this.SendPropertyChanging();
						this._LastInvoicePortalSync = value;
						this.SendPropertyChanged("LastInvoicePortalSync");
						this.OnLastInvoicePortalSyncChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. UBLInvoiceLocation and UBLSalesInvoiceLocation keep their values whatever
		/// it holds.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProcessUBLInvoices", DbType="Bit")]
		public System.Nullable<bool> ProcessUBLInvoices
			{
				get
				{
					return this._ProcessUBLInvoices;
				}
				set
				{
					if ((this._ProcessUBLInvoices != value))
					{
						this.OnProcessUBLInvoicesChanging(value);
						this.SendPropertyChanging();
						this._ProcessUBLInvoices = value;
						this.SendPropertyChanged("ProcessUBLInvoices");
						this.OnProcessUBLInvoicesChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). UBLSalesInvoiceLocation is a separate 200-wide column, and the two may
		/// hold the same text.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UBLInvoiceLocation", DbType="NVarChar(200)")]
		public string UBLInvoiceLocation
			{
				get
				{
					return this._UBLInvoiceLocation;
				}
				set
				{
					if ((this._UBLInvoiceLocation != value))
					{
						this.OnUBLInvoiceLocationChanging(value);
						this.SendPropertyChanging();
						this._UBLInvoiceLocation = value;
						this.SendPropertyChanged("UBLInvoiceLocation");
						this.OnUBLInvoiceLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the counterpart of UBLInvoiceLocation.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UBLSalesInvoiceLocation", DbType="NVarChar(200)")]
		public string UBLSalesInvoiceLocation
			{
				get
				{
					return this._UBLSalesInvoiceLocation;
				}
				set
				{
					if ((this._UBLSalesInvoiceLocation != value))
					{
						this.OnUBLSalesInvoiceLocationChanging(value);
						this.SendPropertyChanging();
						this._UBLSalesInvoiceLocation = value;
						this.SendPropertyChanged("UBLSalesInvoiceLocation");
						this.OnUBLSalesInvoiceLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). The three Portal location columns share this width and are stored
		/// independently.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalInvoiceHotFolderLocation", DbType="NVarChar(200)")]
		public string PortalInvoiceHotFolderLocation
			{
				get
				{
					return this._PortalInvoiceHotFolderLocation;
				}
				set
				{
					if ((this._PortalInvoiceHotFolderLocation != value))
					{
						this.OnPortalInvoiceHotFolderLocationChanging(value);
						this.SendPropertyChanging();
						this._PortalInvoiceHotFolderLocation = value;
						this.SendPropertyChanged("PortalInvoiceHotFolderLocation");
						this.OnPortalInvoiceHotFolderLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the second Portal location column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalSalesInvoiceHotFolderLocation", DbType="NVarChar(200)")]
		public string PortalSalesInvoiceHotFolderLocation
			{
				get
				{
					return this._PortalSalesInvoiceHotFolderLocation;
				}
				set
				{
					if ((this._PortalSalesInvoiceHotFolderLocation != value))
					{
						this.OnPortalSalesInvoiceHotFolderLocationChanging(value);
						this.SendPropertyChanging();
						this._PortalSalesInvoiceHotFolderLocation = value;
						this.SendPropertyChanged("PortalSalesInvoiceHotFolderLocation");
						this.OnPortalSalesInvoiceHotFolderLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the third Portal location column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalInternetbankingLocation", DbType="NVarChar(200)")]
		public string PortalInternetbankingLocation
			{
				get
				{
					return this._PortalInternetbankingLocation;
				}
				set
				{
					if ((this._PortalInternetbankingLocation != value))
					{
						this.OnPortalInternetbankingLocationChanging(value);
						this.SendPropertyChanging();
						this._PortalInternetbankingLocation = value;
						this.SendPropertyChanged("PortalInternetbankingLocation");
						this.OnPortalInternetbankingLocationChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the width of every user, account, password and key column in this class.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceSharingUser", DbType="NVarChar(50)")]
		public string InvoiceSharingUser
			{
				get
				{
					return this._InvoiceSharingUser;
				}
				set
				{
					if ((this._InvoiceSharingUser != value))
					{
						this.OnInvoiceSharingUserChanging(value);
						this.SendPropertyChanging();
						this._InvoiceSharingUser = value;
						this.SendPropertyChanged("InvoiceSharingUser");
						this.OnInvoiceSharingUserChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The text goes to OnInvoiceSharingPasswordChanging and into the field as
		/// given, and PropertyChanged carries only the name InvoiceSharingPassword, not the value.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceSharingPassword", DbType="NVarChar(50)")]
		public string InvoiceSharingPassword
			{
				get
				{
					return this._InvoiceSharingPassword;
				}
				set
				{
					if ((this._InvoiceSharingPassword != value))
					{
						this.OnInvoiceSharingPasswordChanging(value);
						this.SendPropertyChanging();
						this._InvoiceSharingPassword = value;
						this.SendPropertyChanged("InvoiceSharingPassword");
						this.OnInvoiceSharingPasswordChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). A value longer than 50 characters passes the setter and is only checked by
		/// the database.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceSharingApiKey", DbType="NVarChar(50)")]
		public string InvoiceSharingApiKey
			{
				get
				{
					return this._InvoiceSharingApiKey;
				}
				set
				{
					if ((this._InvoiceSharingApiKey != value))
					{
						this.OnInvoiceSharingApiKeyChanging(value);
						this.SendPropertyChanging();
						this._InvoiceSharingApiKey = value;
						this.SendPropertyChanged("InvoiceSharingApiKey");
						this.OnInvoiceSharingApiKeyChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the first of three StoreCove columns that are set independently.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StoreCoveUser", DbType="NVarChar(50)")]
		public string StoreCoveUser
			{
				get
				{
					return this._StoreCoveUser;
				}
				set
				{
					if ((this._StoreCoveUser != value))
					{
						this.OnStoreCoveUserChanging(value);
						this.SendPropertyChanging();
						this._StoreCoveUser = value;
						this.SendPropertyChanged("StoreCoveUser");
						this.OnStoreCoveUserChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). Changes raise events under StoreCovePassword only.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StoreCovePassword", DbType="NVarChar(50)")]
		public string StoreCovePassword
			{
				get
				{
					return this._StoreCovePassword;
				}
				set
				{
					if ((this._StoreCovePassword != value))
					{
						this.OnStoreCovePasswordChanging(value);
						this.SendPropertyChanging();
						this._StoreCovePassword = value;
						this.SendPropertyChanged("StoreCovePassword");
						this.OnStoreCovePasswordChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), the same width as InvoiceSharingApiKey.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StoreCoveApiKey", DbType="NVarChar(50)")]
		public string StoreCoveApiKey
			{
				get
				{
					return this._StoreCoveApiKey;
				}
				set
				{
					if ((this._StoreCoveApiKey != value))
					{
						this.OnStoreCoveApiKeyChanging(value);
						this.SendPropertyChanging();
						this._StoreCoveApiKey = value;
						this.SendPropertyChanged("StoreCoveApiKey");
						this.OnStoreCoveApiKeyChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50) stored as text, so "0123" and "123" remain different values.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Go2UBLKvK", DbType="NVarChar(50)")]
		public string Go2UBLKvK
			{
				get
				{
					return this._Go2UBLKvK;
				}
				set
				{
					if ((this._Go2UBLKvK != value))
					{
						this.OnGo2UBLKvKChanging(value);
						this.SendPropertyChanging();
						this._Go2UBLKvK = value;
						this.SendPropertyChanged("Go2UBLKvK");
						this.OnGo2UBLKvKChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), set independently of Go2UBLKvK and Go2UBLPassword.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Go2UBLAccount", DbType="NVarChar(50)")]
		public string Go2UBLAccount
			{
				get
				{
					return this._Go2UBLAccount;
				}
				set
				{
					if ((this._Go2UBLAccount != value))
					{
						this.OnGo2UBLAccountChanging(value);
						this.SendPropertyChanging();
						this._Go2UBLAccount = value;
						this.SendPropertyChanged("Go2UBLAccount");
						this.OnGo2UBLAccountChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The setter does not compare it with any other credential column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Go2UBLPassword", DbType="NVarChar(50)")]
		public string Go2UBLPassword
			{
				get
				{
					return this._Go2UBLPassword;
				}
				set
				{
					if ((this._Go2UBLPassword != value))
					{
						this.OnGo2UBLPasswordChanging(value);
						this.SendPropertyChanging();
						this._Go2UBLPassword = value;
						this.SendPropertyChanged("Go2UBLPassword");
						this.OnGo2UBLPasswordChanged();
					}
				}
			}
		
		/// <summary>
		/// BigInt allowing NULL, separate from LastInvoiceID. The setter accepts a number lower
		/// than the one held just as it accepts a higher one.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLInvoiceID
			{
				get
				{
					return this._LastUBLInvoiceID;
				}
				set
				{
					if ((this._LastUBLInvoiceID != value))
					{
						this.OnLastUBLInvoiceIDChanging(value);
						this.SendPropertyChanging();
						this._LastUBLInvoiceID = value;
						this.SendPropertyChanged("LastUBLInvoiceID");
						this.OnLastUBLInvoiceIDChanged();
					}
				}
			}
		
		/// <summary>
		/// BigInt allowing NULL, separate from LastSalesInvoiceID.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLSalesInvoiceID
			{
				get
				{
					return this._LastUBLSalesInvoiceID;
				}
				set
				{
					if ((this._LastUBLSalesInvoiceID != value))
					{
						this.OnLastUBLSalesInvoiceIDChanging(value);
						this.SendPropertyChanging();
						this._LastUBLSalesInvoiceID = value;
						this.SendPropertyChanged("LastUBLSalesInvoiceID");
						this.OnLastUBLSalesInvoiceIDChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Enabling it requires no other column to be set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EnableOrderMatching", DbType="Bit")]
		public System.Nullable<bool> EnableOrderMatching
			{
				get
				{
					return this._EnableOrderMatching;
				}
				set
				{
					if ((this._EnableOrderMatching != value))
					{
						this.OnEnableOrderMatchingChanging(value);
						this.SendPropertyChanging();
						this._EnableOrderMatching = value;
						this.SendPropertyChanged("EnableOrderMatching");
						this.OnEnableOrderMatchingChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit paired by name with the two ProjectMatchingLedgernumber columns, which keep
		/// their values when it is switched off.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EnableProjectMatching", DbType="Bit")]
		public System.Nullable<bool> EnableProjectMatching
			{
				get
				{
					return this._EnableProjectMatching;
				}
				set
				{
					if ((this._EnableProjectMatching != value))
					{
						this.OnEnableProjectMatchingChanging(value);
						this.SendPropertyChanging();
						this._EnableProjectMatching = value;
						this.SendPropertyChanged("EnableProjectMatching");
						this.OnEnableProjectMatchingChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(28), the same width as DefaultTegenrekening and PriceDiffLedgerNumber.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectMatchingLedgernumber", DbType="NVarChar(28)")]
		public string ProjectMatchingLedgernumber
			{
				get
				{
					return this._ProjectMatchingLedgernumber;
				}
				set
				{
					if ((this._ProjectMatchingLedgernumber != value))
					{
						this.OnProjectMatchingLedgernumberChanging(value);
						this.SendPropertyChanging();
						this._ProjectMatchingLedgernumber = value;
						this.SendPropertyChanged("ProjectMatchingLedgernumber");
						this.OnProjectMatchingLedgernumberChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(28), the counterpart of ProjectMatchingLedgernumber.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectMatchingLedgernumberSalesInvoice", DbType="NVarChar(28)")]
		public string ProjectMatchingLedgernumberSalesInvoice
			{
				get
				{
					return this._ProjectMatchingLedgernumberSalesInvoice;
				}
				set
				{
					if ((this._ProjectMatchingLedgernumberSalesInvoice != value))
					{
						this.OnProjectMatchingLedgernumberSalesInvoiceChanging(value);
						this.SendPropertyChanging();
						this._ProjectMatchingLedgernumberSalesInvoice = value;
						this.SendPropertyChanged("ProjectMatchingLedgernumberSalesInvoice");
						this.OnProjectMatchingLedgernumberSalesInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// A string column, NVarChar(20), despite the Required suffix. Any text of up to 20
		/// characters is stored as given.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowCommentRequired", DbType="NVarChar(20)")]
		public string WorkflowCommentRequired
			{
				get
				{
					return this._WorkflowCommentRequired;
				}
				set
				{
					if ((this._WorkflowCommentRequired != value))
					{
						this.OnWorkflowCommentRequiredChanging(value);
						this.SendPropertyChanging();
						this._WorkflowCommentRequired = value;
						this.SendPropertyChanged("WorkflowCommentRequired");
						this.OnWorkflowCommentRequiredChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. HideReferenceWhenBookingMade ?? false gives the same result as
		/// GetValueOrDefault(), treating NULL as false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_HideReferenceWhenBookingMade", DbType="Bit")]
		public System.Nullable<bool> HideReferenceWhenBookingMade
			{
				get
				{
					return this._HideReferenceWhenBookingMade;
				}
				set
				{
					if ((this._HideReferenceWhenBookingMade != value))
					{
						this.OnHideReferenceWhenBookingMadeChanging(value);
						this.SendPropertyChanging();
						this._HideReferenceWhenBookingMade = value;
						this.SendPropertyChanged("HideReferenceWhenBookingMade");
						this.OnHideReferenceWhenBookingMadeChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit paired by name with WarehouseDifferenceLimit. The limit is stored whether
		/// this flag is true, false or NULL.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseDifferenceNotAllowed", DbType="Bit")]
		public System.Nullable<bool> WarehouseDifferenceNotAllowed
			{
				get
				{
					return this._WarehouseDifferenceNotAllowed;
				}
				set
				{
					if ((this._WarehouseDifferenceNotAllowed != value))
					{
						this.OnWarehouseDifferenceNotAllowedChanging(value);
						this.SendPropertyChanging();
						this._WarehouseDifferenceNotAllowed = value;
						this.SendPropertyChanged("WarehouseDifferenceNotAllowed");
						this.OnWarehouseDifferenceNotAllowedChanged();
					}
				}
			}
		
		/// <summary>
		/// Decimal(4,2) means four digits in all, two of them after the point, so the column holds
		/// -99.99 to 99.99. A value such as 150 or 12.345 has more digits than the column allows,
		/// and the setter accepts it anyway, leaving it to the database on submit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseDifferenceLimit", DbType="Decimal(4,2)")]
		public System.Nullable<decimal> WarehouseDifferenceLimit
			{
				get
				{
					return this._WarehouseDifferenceLimit;
				}
				set
				{
					// Decimal equality ignores trailing zeros. With 1.5 stored, assigning 1.50 is
					// no change, so no event fires and the field keeps the scale of the earlier
					// value.
					if ((this._WarehouseDifferenceLimit != value))
					{
						this.OnWarehouseDifferenceLimitChanging(value);
						this.SendPropertyChanging();
						this._WarehouseDifferenceLimit = value;
						this.SendPropertyChanged("WarehouseDifferenceLimit");
						this.OnWarehouseDifferenceLimitChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, one of the Warehouse flags, each stored independently of the others.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseEnterQuantities", DbType="Bit")]
		public System.Nullable<bool> WarehouseEnterQuantities
			{
				get
				{
					return this._WarehouseEnterQuantities;
				}
				set
				{
					if ((this._WarehouseEnterQuantities != value))
					{
						this.OnWarehouseEnterQuantitiesChanging(value);
						this.SendPropertyChanging();
						this._WarehouseEnterQuantities = value;
						this.SendPropertyChanged("WarehouseEnterQuantities");
						this.OnWarehouseEnterQuantitiesChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(10), the same width as WebserviceProtocol. A value of 11 characters does not
		/// fit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WebserviceVersion", DbType="NVarChar(10)")]
		public string WebserviceVersion
			{
				get
				{
					return this._WebserviceVersion;
				}
				set
				{
					if ((this._WebserviceVersion != value))
					{
						this.OnWebserviceVersionChanging(value);
						this.SendPropertyChanging();
						this._WebserviceVersion = value;
						this.SendPropertyChanged("WebserviceVersion");
						this.OnWebserviceVersionChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(10). The setter does not limit it to a set of known names; any text of up to 10
		/// characters is stored.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WebserviceProtocol", DbType="NVarChar(10)")]
		public string WebserviceProtocol
			{
				get
				{
					return this._WebserviceProtocol;
				}
				set
				{
					if ((this._WebserviceProtocol != value))
					{
						this.OnWebserviceProtocolChanging(value);
						this.SendPropertyChanging();
						this._WebserviceProtocol = value;
						this.SendPropertyChanged("WebserviceProtocol");
						this.OnWebserviceProtocolChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), stored as given like the other credential columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PasswordOsp", DbType="NVarChar(50)")]
		public string PasswordOsp
			{
				get
				{
					return this._PasswordOsp;
				}
				set
				{
					if ((this._PasswordOsp != value))
					{
						this.OnPasswordOspChanging(value);
						this.SendPropertyChanging();
						this._PasswordOsp = value;
						this.SendPropertyChanged("PasswordOsp");
						this.OnPasswordOspChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), separate from PasswordOsp and PasswordRemoveInvoice.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PasswordTest", DbType="NVarChar(50)")]
		public string PasswordTest
			{
				get
				{
					return this._PasswordTest;
				}
				set
				{
					if ((this._PasswordTest != value))
					{
						this.OnPasswordTestChanging(value);
						this.SendPropertyChanging();
						this._PasswordTest = value;
						this.SendPropertyChanged("PasswordTest");
						this.OnPasswordTestChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200). SELVINIA in the property name is also part of the mapped column name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TempPDFLocationSELVINIAServer", DbType="NVarChar(200)")]
		public string TempPDFLocationSELVINIAServer
			{
				get
				{
					return this._TempPDFLocationSELVINIAServer;
				}
				set
				{
					if ((this._TempPDFLocationSELVINIAServer != value))
					{
						this.OnTempPDFLocationSELVINIAServerChanging(value);
						this.SendPropertyChanging();
						this._TempPDFLocationSELVINIAServer = value;
						this.SendPropertyChanged("TempPDFLocationSELVINIAServer");
						this.OnTempPDFLocationSELVINIAServerChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, the first of several approval and dashboard flags. Each is stored on its
		/// own, and none implies another.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AllowedToForwardInvoice", DbType="Bit")]
		public System.Nullable<bool> AllowedToForwardInvoice
			{
				get
				{
					return this._AllowedToForwardInvoice;
				}
				set
				{
					if ((this._AllowedToForwardInvoice != value))
					{
						this.OnAllowedToForwardInvoiceChanging(value);
						this.SendPropertyChanging();
						this._AllowedToForwardInvoice = value;
						this.SendPropertyChanged("AllowedToForwardInvoice");
						this.OnAllowedToForwardInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. In this class its value does not depend on EnableWorkflow.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ShowWorkflowRemarks", DbType="Bit")]
		public System.Nullable<bool> ShowWorkflowRemarks
			{
				get
				{
					return this._ShowWorkflowRemarks;
				}
				set
				{
					if ((this._ShowWorkflowRemarks != value))
					{
						this.OnShowWorkflowRemarksChanging(value);
						this.SendPropertyChanging();
						this._ShowWorkflowRemarks = value;
						this.SendPropertyChanged("ShowWorkflowRemarks");
						this.OnShowWorkflowRemarksChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. A new instance starts with null, which differs from a stored false both in
		/// HasValue and in the database.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditInvoiceInKing", DbType="Bit")]
		public System.Nullable<bool> EditInvoiceInKing
			{
				get
				{
					return this._EditInvoiceInKing;
				}
				set
				{
					if ((this._EditInvoiceInKing != value))
					{
						this.OnEditInvoiceInKingChanging(value);
						this.SendPropertyChanging();
						this._EditInvoiceInKing = value;
						this.SendPropertyChanged("EditInvoiceInKing");
						this.OnEditInvoiceInKingChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, independent of ApproverCanAccessDashboard.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditApproversInDashboard", DbType="Bit")]
		public System.Nullable<bool> EditApproversInDashboard
			{
				get
				{
					return this._EditApproversInDashboard;
				}
				set
				{
					if ((this._EditApproversInDashboard != value))
					{
						this.OnEditApproversInDashboardChanging(value);
						this.SendPropertyChanging();
						this._EditApproversInDashboard = value;
						this.SendPropertyChanged("EditApproversInDashboard");
						this.OnEditApproversInDashboardChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. This class only stores the flag; it holds no split rows and skips none
		/// itself.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SkipZeroSplitRow", DbType="Bit")]
		public System.Nullable<bool> SkipZeroSplitRow
			{
				get
				{
					return this._SkipZeroSplitRow;
				}
				set
				{
					if ((this._SkipZeroSplitRow != value))
					{
						this.OnSkipZeroSplitRowChanging(value);
						this.SendPropertyChanging();
						this._SkipZeroSplitRow = value;
						this.SendPropertyChanged("SkipZeroSplitRow");
						this.OnSkipZeroSplitRowChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. The class counts no approvers; it only stores the flag.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RequireMinimumOneApprover", DbType="Bit")]
		public System.Nullable<bool> RequireMinimumOneApprover
			{
				get
				{
					return this._RequireMinimumOneApprover;
				}
				set
				{
					if ((this._RequireMinimumOneApprover != value))
					{
						this.OnRequireMinimumOneApproverChanging(value);
						this.SendPropertyChanging();
						this._RequireMinimumOneApprover = value;
						this.SendPropertyChanged("RequireMinimumOneApprover");
						this.OnRequireMinimumOneApproverChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, independent of EditApproversInDashboard, so the two can hold any
		/// combination.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverCanAccessDashboard", DbType="Bit")]
		public System.Nullable<bool> ApproverCanAccessDashboard
			{
				get
				{
					return this._ApproverCanAccessDashboard;
				}
				set
				{
					if ((this._ApproverCanAccessDashboard != value))
					{
						this.OnApproverCanAccessDashboardChanging(value);
						this.SendPropertyChanging();
						this._ApproverCanAccessDashboard = value;
						this.SendPropertyChanged("ApproverCanAccessDashboard");
						this.OnApproverCanAccessDashboardChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). The setter stores the text as given and compares it with nothing.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PasswordRemoveInvoice", DbType="NVarChar(50)")]
		public string PasswordRemoveInvoice
			{
				get
				{
					return this._PasswordRemoveInvoice;
				}
				set
				{
					if ((this._PasswordRemoveInvoice != value))
					{
						this.OnPasswordRemoveInvoiceChanging(value);
						this.SendPropertyChanging();
						this._PasswordRemoveInvoice = value;
						this.SendPropertyChanged("PasswordRemoveInvoice");
						this.OnPasswordRemoveInvoiceChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), one of the four KingDagboekCode columns of equal width.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseKingDagboekCode", DbType="NVarChar(50)")]
		public string WarehouseKingDagboekCode
			{
				get
				{
					return this._WarehouseKingDagboekCode;
				}
				set
				{
					if ((this._WarehouseKingDagboekCode != value))
					{
						this.OnWarehouseKingDagboekCodeChanging(value);
						this.SendPropertyChanging();
						this._WarehouseKingDagboekCode = value;
						this.SendPropertyChanged("WarehouseKingDagboekCode");
						this.OnWarehouseKingDagboekCodeChanged();
					}
				}
			}
		
		/// <summary>
		/// Int allowing NULL. Negative and zero month counts pass the setter like any other int.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseReceiptMonths", DbType="Int")]
		public System.Nullable<int> WarehouseReceiptMonths
			{
				get
				{
					return this._WarehouseReceiptMonths;
				}
				set
				{
					if ((this._WarehouseReceiptMonths != value))
					{
						this.OnWarehouseReceiptMonthsChanging(value);
						this.SendPropertyChanging();
						this._WarehouseReceiptMonths = value;
						this.SendPropertyChanged("WarehouseReceiptMonths");
						this.OnWarehouseReceiptMonthsChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50). In this class it is unrelated to AdministratieCode, which has the same
		/// width.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDev_AdmiCode", DbType="NVarChar(50)")]
		public string CustomDev_AdmiCode
			{
				get
				{
					return this._CustomDev_AdmiCode;
				}
				set
				{
					if ((this._CustomDev_AdmiCode != value))
					{
						this.OnCustomDev_AdmiCodeChanging(value);
						this.SendPropertyChanging();
						this._CustomDev_AdmiCode = value;
						this.SendPropertyChanged("CustomDev_AdmiCode");
						this.OnCustomDev_AdmiCodeChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(50), unlike the 28-wide ProjectMatchingLedgernumber and PriceDiffLedgerNumber
		/// columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomDev_VRBuyingLedgerNumber", DbType="NVarChar(50)")]
		public string CustomDev_VRBuyingLedgerNumber
			{
				get
				{
					return this._CustomDev_VRBuyingLedgerNumber;
				}
				set
				{
					if ((this._CustomDev_VRBuyingLedgerNumber != value))
					{
						this.OnCustomDev_VRBuyingLedgerNumberChanging(value);
						this.SendPropertyChanging();
						this._CustomDev_VRBuyingLedgerNumber = value;
						this.SendPropertyChanged("CustomDev_VRBuyingLedgerNumber");
						this.OnCustomDev_VRBuyingLedgerNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. It is only stored here; this class applies no ordering.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExportInDateOrder", DbType="Bit")]
		public System.Nullable<bool> ExportInDateOrder
			{
				get
				{
					return this._ExportInDateOrder;
				}
				set
				{
					if ((this._ExportInDateOrder != value))
					{
						this.OnExportInDateOrderChanging(value);
						this.SendPropertyChanging();
						this._ExportInDateOrder = value;
						this.SendPropertyChanged("ExportInDateOrder");
						this.OnExportInDateOrderChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(200), the same width as PaymentDiscountDefaultDescription.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PaymentCreditReductionDefaultDescription", DbType="NVarChar(200)")]
		public string PaymentCreditReductionDefaultDescription
			{
				get
				{
					return this._PaymentCreditReductionDefaultDescription;
				}
				set
				{
					if ((this._PaymentCreditReductionDefaultDescription != value))
					{
						this.OnPaymentCreditReductionDefaultDescriptionChanging(value);
						this.SendPropertyChanging();
						this._PaymentCreditReductionDefaultDescription = value;
						this.SendPropertyChanged("PaymentCreditReductionDefaultDescription");
						this.OnPaymentCreditReductionDefaultDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. WarehouseReceiptMonths and WarehouseReceiptNumberInDescription are
		/// separate columns that it does not change.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UseWarehouseReceiptDate", DbType="Bit")]
		public System.Nullable<bool> UseWarehouseReceiptDate
			{
				get
				{
					return this._UseWarehouseReceiptDate;
				}
				set
				{
					if ((this._UseWarehouseReceiptDate != value))
					{
						this.OnUseWarehouseReceiptDateChanging(value);
						this.SendPropertyChanging();
						this._UseWarehouseReceiptDate = value;
						this.SendPropertyChanged("UseWarehouseReceiptDate");
						this.OnUseWarehouseReceiptDateChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, stored independently of UseWarehouseReceiptDate.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseReceiptNumberInDescription", DbType="Bit")]
		public System.Nullable<bool> WarehouseReceiptNumberInDescription
			{
				get
				{
					return this._WarehouseReceiptNumberInDescription;
				}
				set
				{
					if ((this._WarehouseReceiptNumberInDescription != value))
					{
						this.OnWarehouseReceiptNumberInDescriptionChanging(value);
						this.SendPropertyChanging();
						this._WarehouseReceiptNumberInDescription = value;
						this.SendPropertyChanged("WarehouseReceiptNumberInDescription");
						this.OnWarehouseReceiptNumberInDescriptionChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, the first of four WarnFor flags. Combining them with | follows
		/// three-valued logic: true | null is true and false | null is null, so a NULL flag can
		/// make a combined test null.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarnForRequiredFields", DbType="Bit")]
		public System.Nullable<bool> WarnForRequiredFields
			{
				get
				{
					return this._WarnForRequiredFields;
				}
				set
				{
					if ((this._WarnForRequiredFields != value))
					{
						this.OnWarnForRequiredFieldsChanging(value);
						this.SendPropertyChanging();
						this._WarnForRequiredFields = value;
						this.SendPropertyChanged("WarnForRequiredFields");
						this.OnWarnForRequiredFieldsChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. Setting it to true does not set WarnForRequiredFields.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarnForIBANRequired", DbType="Bit")]
		public System.Nullable<bool> WarnForIBANRequired
			{
				get
				{
					return this._WarnForIBANRequired;
				}
				set
				{
					if ((this._WarnForIBANRequired != value))
					{
						this.OnWarnForIBANRequiredChanging(value);
						this.SendPropertyChanging();
						this._WarnForIBANRequired = value;
						this.SendPropertyChanged("WarnForIBANRequired");
						this.OnWarnForIBANRequiredChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, separate from NoneVATCompany.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarnForVATRequired", DbType="Bit")]
		public System.Nullable<bool> WarnForVATRequired
			{
				get
				{
					return this._WarnForVATRequired;
				}
				set
				{
					if ((this._WarnForVATRequired != value))
					{
						this.OnWarnForVATRequiredChanging(value);
						this.SendPropertyChanging();
						this._WarnForVATRequired = value;
						this.SendPropertyChanged("WarnForVATRequired");
						this.OnWarnForVATRequiredChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, the last of the four WarnFor flags, each of which raises PropertyChanged
		/// under its own name.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarnForCompanyRequired", DbType="Bit")]
		public System.Nullable<bool> WarnForCompanyRequired
			{
				get
				{
					return this._WarnForCompanyRequired;
				}
				set
				{
					if ((this._WarnForCompanyRequired != value))
					{
						this.OnWarnForCompanyRequiredChanging(value);
						this.SendPropertyChanging();
						this._WarnForCompanyRequired = value;
						this.SendPropertyChanged("WarnForCompanyRequired");
						this.OnWarnForCompanyRequiredChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, separate from HideInvoiceCostBookingDateField.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_HideInvoiceBookingDateField", DbType="Bit")]
		public System.Nullable<bool> HideInvoiceBookingDateField
			{
				get
				{
					return this._HideInvoiceBookingDateField;
				}
				set
				{
					if ((this._HideInvoiceBookingDateField != value))
					{
						this.OnHideInvoiceBookingDateFieldChanging(value);
						this.SendPropertyChanging();
						this._HideInvoiceBookingDateField = value;
						this.SendPropertyChanged("HideInvoiceBookingDateField");
						this.OnHideInvoiceBookingDateFieldChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit, the counterpart of HideInvoiceBookingDateField.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_HideInvoiceCostBookingDateField", DbType="Bit")]
		public System.Nullable<bool> HideInvoiceCostBookingDateField
			{
				get
				{
					return this._HideInvoiceCostBookingDateField;
				}
				set
				{
					if ((this._HideInvoiceCostBookingDateField != value))
					{
						this.OnHideInvoiceCostBookingDateFieldChanging(value);
						this.SendPropertyChanging();
						this._HideInvoiceCostBookingDateField = value;
						this.SendPropertyChanged("HideInvoiceCostBookingDateField");
						this.OnHideInvoiceCostBookingDateFieldChanged();
					}
				}
			}
		
		/// <summary>
		/// NVarChar(28), the same width as the DefaultTegenrekening columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PriceDiffLedgerNumber", DbType="NVarChar(28)")]
		public string PriceDiffLedgerNumber
			{
				get
				{
					return this._PriceDiffLedgerNumber;
				}
				set
				{
					if ((this._PriceDiffLedgerNumber != value))
					{
						this.OnPriceDiffLedgerNumberChanging(value);
						this.SendPropertyChanging();
						this._PriceDiffLedgerNumber = value;
						this.SendPropertyChanged("PriceDiffLedgerNumber");
						this.OnPriceDiffLedgerNumberChanged();
					}
				}
			}
		
		/// <summary>
		/// Nullable Bit. This class only stores it.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AnonimizeLogging", DbType="Bit")]
		public System.Nullable<bool> AnonimizeLogging
			{
				get
				{
					return this._AnonimizeLogging;
				}
				set
				{
					if ((this._AnonimizeLogging != value))
					{
						this.OnAnonimizeLoggingChanging(value);
						this.SendPropertyChanging();
						this._AnonimizeLogging = value;
						this.SendPropertyChanged("AnonimizeLogging");
						this.OnAnonimizeLoggingChanged();
					}
				}
			}
		
		/// <summary>
		/// DateTime allowing NULL, subject to the same datetime range and rounding as
		/// LastInvoicePortalSync. Setting it to null clears the column on submit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ImportStartDateTime", DbType="DateTime")]
		public System.Nullable<System.DateTime> ImportStartDateTime
			{
				get
				{
					return this._ImportStartDateTime;
				}
				set
				{
					if ((this._ImportStartDateTime != value))
					{
						this.OnImportStartDateTimeChanging(value);
						this.SendPropertyChanging();
						this._ImportStartDateTime = value;
						this.SendPropertyChanged("ImportStartDateTime");
						this.OnImportStartDateTimeChanged();
					}
				}
			}

		/// <summary>
		/// NVarChar(3), like the other short JobNumber columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage = "_ProjectMutationJobNumber", DbType = "NVarChar(3)")]
		public string ProjectMutationJobNumber
		{
			get
			{
				return this._ProjectMutationJobNumber;
			}
			set
			{
				if ((this._ProjectMutationJobNumber != value))
				{
					// Calls the hook without Job in its name, as declared among the hooks.
					this.OnProjectMutationNumberChanging(value);
					this.SendPropertyChanging();
					this._ProjectMutationJobNumber = value;
					this.SendPropertyChanged("ProjectMutationJobNumber");
					this.OnProjectMutationNumberChanged();
				}
			}
		}

		/// <summary>
		/// NVarChar(50), the fourth of the equal-width KingDagboekCode columns.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectKingDagboekCode", DbType="NVarChar(50)")]
		public string ProjectKingDagboekCode
		{
			get
			{
				return this._ProjectKingDagboekCode;
			}
			set
			{
				if ((this._ProjectKingDagboekCode != value))
				{
					this.OnProjectKingDagboekCodeChanging(value);
					this.SendPropertyChanging();
					this._ProjectKingDagboekCode = value;
					this.SendPropertyChanged("ProjectKingDagboekCode");
					this.OnProjectKingDagboekCodeChanged();
				}
			}
		}

		/// <summary>
		/// Nullable Bit paired by name with ProjectMutationJobNumber and ProjectKingDagboekCode,
		/// which keep their values whatever it holds.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EnableProjectMutations", DbType="Bit")]
		public System.Nullable<bool> EnableProjectMutations
			{
				get
				{
					return this._EnableProjectMutations;
				}
				set
				{
					if ((this._EnableProjectMutations != value))
					{
						this.OnEnableProjectMutationsChanging(value);
						this.SendPropertyChanging();
						this._EnableProjectMutations = value;
						this.SendPropertyChanged("EnableProjectMutations");
						this.OnEnableProjectMutationsChanged();
					}
				}
			}
		
		/// <summary>
		/// Raised by SendPropertyChanging before a field changes. The args always carry an empty
		/// property name.
		/// </summary>
		public event PropertyChangingEventHandler PropertyChanging;
		
		/// <summary>
		/// Raised by SendPropertyChanged after a field changes, carrying the property's name.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;
		
		/// <summary>
		/// Called by every setter after its Changing hook and before the assignment. Since it is
		/// protected virtual, a derived class can override it, but an override that skips raising
		/// the event also hides the change from a tracking DataContext.
		/// </summary>
		protected virtual void SendPropertyChanging()
			{
				// With no subscriber the event field is null and nothing is raised, so a detached
				// instance changes silently.
				if ((this.PropertyChanging != null))
				{
					// Passes the shared emptyChangingEventArgs, so no allocation happens per
					// change.
					this.PropertyChanging(this, emptyChangingEventArgs);
				}
			}
		
		/// <summary>
		/// Called by every setter after the field holds the new value, with the literal name of the
		/// property.
		/// </summary>
		protected virtual void SendPropertyChanged(String propertyName)
			{
				// Nothing is raised when no listener is attached.
				if ((this.PropertyChanged != null))
				{
					// A fresh PropertyChangedEventArgs is created on each call because each
					// carries a different property name.
					this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
				}
			}
	}
}
#pragma warning restore 1591
