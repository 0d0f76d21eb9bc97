/*
 * Keeps per-administration settings in the KingConfig table and moves them between that table and
 * KingConfigDAL, a plain property bag that callers read, edit and pass back. Each static method
 * opens its own DatabaseDAL.Context in a using block, finds rows by ID, by a flag or by an account
 * value, changes the tracked KingConfig entity and commits with one SubmitChanges, so no entity
 * outlives a call. Reads project rows into new KingConfigDAL objects: GetAdminKingConfig fills
 * nearly every field, while GetActiveAdminKingConfigs fills only a short list. Writes come in
 * three forms. SaveConfiguration copies a whole row; narrow setters handle the counters, sync
 * time, import status, job numbers and description; table-wide setters handle CustomDev and
 * AnonimizeLogging. New rows come from CreateOrGetDefaultConfigurationID, which makes sure a
 * default row exists, and from CreateAdminConfiguration, which clones a template row for a new
 * administration code.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Data.Linq;
using System.Data.Linq.SqlClient;
using SQL;
using SELVINIA.Helpers;
using System.Data.SqlServerCe;
using SELVINIA.Enums;

namespace SELVINIA.DAL
{
    /// <summary>
    /// A detached copy of one KingConfig row. Most flags are bool?, so a column that was never set
    /// stays null rather than false until a reader converts it. Some names differ from the entity:
    /// IsDefault, UseCustomConfig and IsEnabled map to isDefault, useCustomConfig and isEnabled,
    /// and the three LedgerMatching fields live in the entity's ProjectMatching columns. An
    /// instance holds only what the method that built it filled in, and every other property keeps
    /// its CLR default.
    /// </summary>
    public class KingConfigDAL
    {
        #region "properties"

        /// <summary>
        /// The key of the KingConfig row. SaveConfiguration, the narrow setters and
        /// DeleteConfigurationByID all look rows up by it. A value of 0 marks an object that was
        /// never loaded from a row, such as the one CreateAdminConfiguration returns when its
        /// template ID is not found.
        /// </summary>
        public long ID { get; set; }
        /// <summary>
        /// Both branches of GetActiveAdminKingConfigs keep only rows where this is true, so null
        /// hides a configuration just as false does. A template-less row from
        /// CreateAdminConfiguration gets true, a cloned row takes its template's value, and the
        /// default row made by CreateOrGetDefaultConfigurationID leaves it unset.
        /// </summary>
        public bool? Actief { get; set; }
        /// <summary>
        /// Both list queries sort on this value, and AzureADAccountSetForGo2UBL and
        /// InvoiceSharingAccountSet return it. The default row gets the text DEFAULT, and cloned
        /// rows take the code passed to CreateAdminConfiguration rather than their template's code.
        /// </summary>
        public string AdministratieCode { get; set; }

        #region custom
        /// <summary>
        /// The default row starts with the text Omschrijving factuur here. Administrations cloned
        /// later inherit whatever the default row holds at clone time, not this starting text.
        /// </summary>
        public string ArchiefstukOpmerkingveld { get; set; }
        public string CustomBoekingsgangDescription { get; set; }
        public string CustomDescription { get; set; }
        public string CustomJournalRowDescription { get; set; }
        public string CustomPaymentDescription { get; set; }
        /// <summary>
        /// Paired with SetDefaultTegenrekening. Both are saved, cloned and read back by
        /// GetAdminKingConfig, but nothing in this class uses one to decide the other.
        /// </summary>
        public string DefaultTegenrekening { get; set; }
        public string KingDagboekCode { get; set; }
        public string KingDigitaalArchiefCode { get; set; }
        public string KingJobFoutlogDigitaalArchief { get; set; }
        public string KingJobFoutlogJournaal { get; set; }
        public string KingJobNummerDigitaalArchief { get; set; }
        public string KingJobNummerJournaalposten { get; set; }
        public string LocatiePDFScanBestanden { get; set; }
        /// <summary>
        /// Set to false on a new default row, left null on a template-less row, and copied on a
        /// clone.
        /// </summary>
        public bool? SetDefaultTegenrekening { get; set; }
        public string SetMiscCreditor { get; set; }
        /// <summary>
        /// False on a new default row. Rows created by CreateAdminConfiguration without a template
        /// leave it null.
        /// </summary>
        public bool? UseSystemDate { get; set; }
        #endregion custom

        #region systeem
        /// <summary>
        /// Written only by SaveImportInProgressStatus, always together with ImportStartDateTime.
        /// SaveConfiguration does not touch it, so saving settings can neither set nor clear an
        /// import in progress. Only GetAdminKingConfig reads it back.
        /// </summary>
        public bool? ImportInProgress { get; set; }
        /// <summary>
        /// Not nullable here, although readers treat the column as nullable. GetAdminKingConfig
        /// substitutes SqlDateTime.MinValue, the smallest value a SQL Server datetime stores. Any
        /// object not built by GetAdminKingConfig holds DateTime.MinValue, so a check for "never
        /// started" has to accept both values.
        /// </summary>
        public DateTime ImportStartDateTime { get; set; }
        #endregion systeem

        #region dev
        /// <summary>
        /// Shared by all rows. SetExtraFunctionalityCode writes the same code to every row and
        /// GetExtraFunctionalityCode reads one back. SaveConfiguration does not write it and
        /// CreateAdminConfiguration does not copy it, so a new row holds null until
        /// SetExtraFunctionalityCode runs again.
        /// </summary>
        public string CustomDev { get; set; }
        /// <summary>
        /// This and CustomDev_XMLLocation1 are saved, cloned and filled by every read method here,
        /// including the short projections of GetActiveAdminKingConfigs.
        /// </summary>
        public string CustomDev_PDFLocation1 { get; set; }
        public string CustomDev_XMLLocation1 { get; set; }
        #endregion dev

        #region salesinvoice
        public string KingDagboekCodeVerkoopfacturen { get; set; }
        public string LocatiePDFScanBestandenVerkoopfacturen { get; set; }
        public string DefaultMiscCreditorSalesInvoice { get; set; }
        public bool? SetDefaultTegenrekeningSalesInvoice { get; set; }
        public string DefaultTegenrekeningSalesInvoice { get; set; }
        /// <summary>
        /// False on a new default row. Included in both list projections of
        /// GetActiveAdminKingConfigs as well as in GetAdminKingConfig.
        /// </summary>
        public bool? ProcessSalesInvoices { get; set; }
        public string KingDigitaalArchiefsoortCodeSalesInvoice { get; set; }
        #endregion salesinvoice

        #region koppelactiviteiten
        public string KingJobNumberExportCreditors { get; set; }
        public string KingJobFoutLogCreditors { get; set; }
        public string KingJobNumberExportDebtors { get; set; }
        public string KingJobFoutLogDebtors { get; set; }
        public bool? AllowNewRelations { get; set; }
        #endregion

        #region ubl
        /// <summary>
        /// A counter written by SaveLastInvoiceID and also by SaveConfiguration, which copies every
        /// field. Saving a KingConfigDAL that was read before SaveLastInvoiceID ran therefore
        /// writes the older number back. CreateAdminConfiguration does not copy it, so a cloned row
        /// starts at null.
        /// </summary>
        public long? LastInvoiceID { get; set; }
        /// <summary>
        /// Follows the same rules as LastInvoiceID. This field and the next two have
        /// SaveLastSalesInvoiceID, SaveLastUBLInvoiceID and SaveLastUBLSalesInvoiceID as their
        /// narrow setters, and SaveConfiguration overwrites all of them as well.
        /// </summary>
        public long? LastSalesInvoiceID { get; set; }
        public long? LastUBLInvoiceID { get; set; }
        public long? LastUBLSalesInvoiceID { get; set; }
        /// <summary>
        /// Maps to the entity's isDefault. CreateOrGetDefaultConfigurationID reads the row where it
        /// is true with SingleOrDefault, so a second true row makes that call throw. The no-user
        /// branch of GetActiveAdminKingConfigs hides rows where it is true.
        /// </summary>
        public bool? IsDefault { get; set; }
        /// <summary>
        /// Maps to useCustomConfig. It is false on the default row and on template-less rows, and a
        /// clone keeps its template's value.
        /// </summary>
        public bool? UseCustomConfig { get; set; }
        public bool? AllowBlockInvoices { get; set; }
        public string KingWebserviceLocation { get; set; }
        public string AdmiDescription { get; set; }
        /// <summary>
        /// Maps to isEnabled, which is set true on the default row and on template-less rows. The
        /// list queries do not filter on it; they test Actief instead.
        /// </summary>
        public bool? IsEnabled { get; set; }
        #endregion

        #region Project
        public string KingJobNumberExportLedgers { get; set; }
        public string KingJobFoutLogLedgers { get; set; }
        #endregion

        #region Workflow
        /// <summary>
        /// A plain int. Readers pass the entity value through Convert.ToInt32 so the model always
        /// carries a number. An object built by GetActiveAdminKingConfigs leaves it at 0 because
        /// that projection does not include it.
        /// </summary>
        public int WorkflowMaxDays { get; set; }
        public bool? WorkflowOverruleStatus { get; set; }
        public bool? WorkflowKeepBlockWhenApproved { get; set; }
        /// <summary>
        /// True on a new default row. A template-less row leaves it unset, while a clone copies its
        /// template's value.
        /// </summary>
        public bool? EnableWorkflow { get; set; }
        #endregion

        #region BookingExport
        public bool? ExportAsOneBG { get; set; }
        #endregion

        #region ManualItemNumber
        public bool? ManualItemNumber { get; set; }
        public string ManualItemNumberDescription { get; set; }
        #endregion

        #region SalesInvoiceSet
        public bool? ManualItemNumberSalesInvoices { get; set; }
        public string ManualItemNumberDescriptionSalesInvoices { get; set; }
        public bool? SalesInvoiceStripKingNumber { get; set; }
        #endregion

        #region VAT
        public bool? NoneVATCompany { get; set; }
        #endregion

        #region Job Inistiators

        /// <summary>
        /// This and the five job numbers below are the targets of UpdateKingJobNumberAsync, one
        /// column per KingJobType case. They are also saved by SaveConfiguration and copied into
        /// clones.
        /// </summary>
        public string ArchiveJobNumber { get; set; }
        public string JournalJobNumber { get; set; }
        public string CreditorJobNumber { get; set; }
        public string DebtorJobNumber { get; set; }
        public string LedgerJobNumber { get; set; }
        public string ProjectMutationJobNumber { get; set; }
        #endregion

        #region Webservice

        /// <summary>
        /// Saved, cloned and read alongside KingWebserviceLocation. This class never combines the
        /// two into one address.
        /// </summary>
        public string KingWebservicePort { get; set; }
        #endregion

        #region ExternalInvoiceID
        public bool? ManualItemNumberISExternalInvoiceID { get; set; }
        #endregion

        #region PaymentDiscounts
        public bool? ProcessPaymentDiscounts { get; set; }
        public string PaymentDiscountDefaultDescription { get; set; }
        public string PaymentCreditReductionDefaultDescription { get; set; }
        #endregion

        #region GAccounts
        public bool? ProcessGAccounts { get; set; }

        /// <summary>
        /// Projected by both list queries and by GetAdminKingConfig.
        /// </summary>
        public bool? ProcessUBLInvoices { get; set; }
        public string GAccountVRName { get; set; }
        public string GAccountPercentageVRName { get; set; }
        public string GAccountDefaultDescription { get; set; }

        public bool? SplitRowsVATIncluded { get; set; }
        public bool? SplitRowsVATIncludedSalesInvoices { get; set; }
        #endregion

        #region WorkflowTemporaryPDF
        /// <summary>
        /// Saved, cloned and read together with EnableWorkflowTemporaryPDFLocation, though nothing
        /// here makes one depend on the other.
        /// </summary>
        public string WorkflowTemporaryPDFLocation { get; set; }
        public bool? EnableWorkflowTemporaryPDFLocation { get; set; }
        #endregion

        #region PaymentDiscountTax
        public bool? CalcPaymentDiscountOnTaxIncluded { get; set; }
        #endregion

        #region UBL
        /// <summary>
        /// SaveLastInvoicePortalSync only ever moves this forward, but SaveConfiguration writes the
        /// caller's value as is, which can move it back or set it to null. CreateAdminConfiguration
        /// does not copy it, so a clone starts with null, and GetLastInvoicePortalSync reports that
        /// null as DateTime.MinValue.
        /// </summary>
        public DateTime? LastInvoicePortalSync { get; set; }
        public string UBLInvoiceLocation { get; set; }
        public string UBLSalesInvoiceLocation { get; set; }
        /// <summary>
        /// InvoiceSharingAccountSet finds an administration by an exact match on this field.
        /// </summary>
        public string InvoiceSharingUser { get; set; }
        /// <summary>
        /// The passwords and API keys in this group are held as plain strings. They are copied into
        /// every administration cloned from a template and returned by both list projections and by
        /// GetAdminKingConfig.
        /// </summary>
        public string InvoiceSharingPassword { get; set; }
        public string InvoiceSharingApiKey { get; set; }
        public string Go2UBLKvK { get; set; }
        /// <summary>
        /// AzureADAccountSetForGo2UBL looks up an administration by an exact match on this value.
        /// </summary>
        public string Go2UBLAccount { get; set; }
        public string Go2UBLPassword { get; set; }
        public string StoreCoveUser { get; set; }
        public string StoreCovePassword { get; set; }
        public string StoreCoveApiKey { get; set; }

        public string PortalInvoiceHotFolderLocation { get; set; }
        public string PortalSalesInvoiceHotFolderLocation { get; set; }
        public string PortalInternetbankingLocation { get; set; }
        #endregion

        #region Matching

        public bool? EnableOrderMatching { get; set; }
        /// <summary>
        /// Stored in the entity's EnableProjectMatching column. The next two fields live in
        /// ProjectMatchingLedgernumber and ProjectMatchingLedgernumberSalesInvoice. Save, clone and
        /// both readers all follow this pairing, so new code that moves data between the two types
        /// must do the same.
        /// </summary>
        public bool? EnableLedgerMatching { get; set; }
        public string LedgerMatchingLedgernumber { get; set; }
        public string LedgerMatchingLedgernumberSalesInvoice { get; set; }
        public bool? EnableProjectMutations { get; set; }


        #endregion

        #region Dev

        /// <summary>
        /// A string rather than a flag. The class copies it without interpreting it.
        /// </summary>
        public string WorkflowCommentRequired { get; set; }
        public bool? HideReferenceWhenBookingMade { get; set; }
        #endregion

        #region Warehouse

        public bool? WarehouseDifferenceNotAllowed { get; set; }
        /// <summary>
        /// A nullable decimal that every write and read copies unchanged. No default is applied
        /// when it is null.
        /// </summary>
        public decimal? WarehouseDifferenceLimit { get; set; }

        public bool? WarehouseEnterQuantities { get; set; }
        #endregion

        #region Webservice
        public string WebserviceVersion { get; set; }
        public string WebserviceProtocol { get; set; }
        public string PasswordOsp { get; set; }
        public string PasswordRemoveInvoice { get; set; }
        public string PasswordTest { get; set; }
        public string TempPDFLocationSELVINIAServer { get; set; }
        public bool? AllowedToForwardInvoice { get; set; }
        #endregion

        #region WorkflowRemarks
        public bool? ShowWorkflowRemarks { get; set; }
        #endregion

        #region WebDashboard
        public bool? EditInvoiceInKing { get; set; }
        public bool? EditApproversInDashboard { get; set; }
        #endregion

        #region SplitRows
        public bool? SkipZeroSplitRow { get; set; }
        #endregion

        #region Approvers
        public bool? RequireMinimumOneApprover { get; set; }
        public bool? ApproverCanAccessDashboard { get; set; }
        #endregion

        #region Warehouse
        public string WarehouseKingDagboekCode { get; set; }
        /// <summary>
        /// A plain int. Readers turn a null column into 1 with ?? 1, so a row that never had it set
        /// reports one month. An object built by GetActiveAdminKingConfigs leaves it at 0.
        /// </summary>
        public int WarehouseReceiptMonths { get; set; }
        #endregion

        #region CustomDevAdmi
        public string CustomDev_AdmiCode { get; set; }
        public string CustomDev_VRBuyingLedgerNumber { get; set; }
        #endregion

        #region ProjectJournal
        public string ProjectKingDagboekCode { get; set; }
        #endregion

        #region Warehouse
        public bool? UseWarehouseReceiptDate { get; set; }
        public bool? WarehouseReceiptNumberInDescription { get; set; }
        #endregion

        #region RequiredFieldWarnings

        /// <summary>
        /// This and the three specific warnings below are saved and cloned independently. Nothing
        /// here derives one from another.
        /// </summary>
        public bool? WarnForRequiredFields { get; set; }
        public bool? WarnForIBANRequired { get; set; }
        public bool? WarnForVATRequired { get; set; }
        public bool? WarnForCompanyRequired { get; set; }
        #endregion

        #region HideBookingDateFields
        public bool? HideInvoiceBookingDateField { get; set; }
        public bool? HideInvoiceCostBookingDateField { get; set; }
        #endregion

        #region ExportOrderAndPriceDifference
        /// <summary>
        /// SaveConfiguration writes this inside its CustomDevAdmi block, next to the CustomDev
        /// fields, but it is saved like any other field.
        /// </summary>
        public bool? ExportInDateOrder { get; set; }
        public string PriceDiffLedgerNumber { get; set; }
        #endregion

        #region Logging
        /// <summary>
        /// The only non-nullable flag. Readers apply ?? false to the entity value.
        /// SetAnonimizeLogging writes it to every row and SaveConfiguration never writes it.
        /// GetAdminKingConfig does not fill it either, so that method's result always shows false
        /// here.
        /// </summary>
        public bool AnonimizeLogging { get; set; }
        #endregion

        #endregion "properties"

        #region staticmethods

        #region SaveAndDelete

        /// <summary>
        /// Removes the row with this ID if one exists. It returns true whether or not a row
        /// matched, and a failing commit surfaces as an exception rather than false. IsDefault is
        /// not checked, so the default row can be deleted too, and the next
        /// CreateOrGetDefaultConfigurationID call then inserts a fresh one with the starting
        /// values.
        /// </summary>
        public static bool DeleteConfigurationByID(long kingconfigid)
        {
            using (var context = DatabaseDAL.Context)
            {
                // FirstOrDefault gives null for an unknown ID, which skips the delete entirely.
                var existingconfig = context.GetTable<KingConfig>().Where(delete => delete.ID == kingconfigid).FirstOrDefault();
                if (existingconfig != null)
                {
                    // DeleteOnSubmit only marks the entity for removal. The DELETE statement is
                    // sent by the SubmitChanges call that follows.
                    context.GetTable<KingConfig>().DeleteOnSubmit(existingconfig);
                    context.SubmitChanges();
                }
            }
            return true;
        }

        /// <summary>
        /// Copies the caller's values field by field onto the stored row with the same ID and
        /// commits them in one SubmitChanges. An unknown ID, 0 included, writes nothing and still
        /// returns true, because this method never inserts. Fields outside the copy list keep their
        /// stored values: CustomDev, ImportInProgress, ImportStartDateTime and AnonimizeLogging,
        /// which have their own setters.
        /// </summary>
        public static bool SaveConfiguration(KingConfigDAL kingconfig)
        {
            using (var context = DatabaseDAL.Context)
            {
                // Loading the entity through this context puts it under change tracking. The later
                // SubmitChanges turns the assignments below into a single UPDATE.
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == kingconfig.ID).FirstOrDefault();
                if (existingconfig != null)
                {
                    // Each assignment replaces the stored value, null included. An object filled
                    // by GetActiveAdminKingConfigs carries null or zero for most fields, so saving
                    // it would blank those columns. GetAdminKingConfig fills every field this
                    // method writes.
                    existingconfig.Actief = kingconfig.Actief;
                    existingconfig.AdministratieCode = kingconfig.AdministratieCode;
                    existingconfig.AdmiDescription = kingconfig.AdmiDescription;

                    #region custom
                    existingconfig.AllowNewRelations = kingconfig.AllowNewRelations;
                    existingconfig.ArchiefstukOpmerkingveld = kingconfig.ArchiefstukOpmerkingveld;
                    existingconfig.CustomBoekingsgangDescription = kingconfig.CustomBoekingsgangDescription;
                    existingconfig.CustomDescription = kingconfig.CustomDescription;
                    existingconfig.CustomDev_PDFLocation1 = kingconfig.CustomDev_PDFLocation1;
                    existingconfig.CustomDev_XMLLocation1 = kingconfig.CustomDev_XMLLocation1;
                    existingconfig.CustomJournalRowDescription = kingconfig.CustomJournalRowDescription;
                    existingconfig.CustomPaymentDescription = kingconfig.CustomPaymentDescription;
                    existingconfig.DefaultMiscCreditorSalesInvoice = kingconfig.DefaultMiscCreditorSalesInvoice;
                    existingconfig.DefaultTegenrekening = kingconfig.DefaultTegenrekening;
                    existingconfig.DefaultTegenrekeningSalesInvoice = kingconfig.DefaultTegenrekeningSalesInvoice;
                    // The DAL's IsDefault lands in isDefault. Saving true on a second row leaves
                    // two default rows, and CreateOrGetDefaultConfigurationID then throws on its
                    // SingleOrDefault.
                    existingconfig.isDefault = kingconfig.IsDefault;
                    existingconfig.KingDagboekCode = kingconfig.KingDagboekCode;
                    existingconfig.KingDagboekCodeVerkoopfacturen = kingconfig.KingDagboekCodeVerkoopfacturen;
                    existingconfig.KingDigitaalArchiefCode = kingconfig.KingDigitaalArchiefCode;
                    existingconfig.KingDigitaalArchiefsoortCodeSalesInvoice = kingconfig.KingDigitaalArchiefsoortCodeSalesInvoice;
                    existingconfig.KingJobFoutLogCreditors = kingconfig.KingJobFoutLogCreditors;
                    existingconfig.KingJobFoutLogDebtors = kingconfig.KingJobFoutLogDebtors;
                    existingconfig.KingJobFoutlogDigitaalArchief = kingconfig.KingJobFoutlogDigitaalArchief;
                    existingconfig.KingJobFoutlogJournaal = kingconfig.KingJobFoutlogJournaal;
                    existingconfig.KingJobNumberExportCreditors = kingconfig.KingJobNumberExportCreditors;
                    existingconfig.KingJobNumberExportDebtors = kingconfig.KingJobNumberExportDebtors;
                    existingconfig.KingJobNummerDigitaalArchief = kingconfig.KingJobNummerDigitaalArchief;
                    existingconfig.KingJobNummerJournaalposten = kingconfig.KingJobNummerJournaalposten;
                    // The four counters are saved as well, so they must be current on the object
                    // being saved. Otherwise this save undoes what SaveLastInvoiceID and its
                    // siblings wrote in the meantime.
                    existingconfig.LastInvoiceID = kingconfig.LastInvoiceID;
                    existingconfig.LastSalesInvoiceID = kingconfig.LastSalesInvoiceID;
                    existingconfig.LastUBLInvoiceID = kingconfig.LastUBLInvoiceID;
                    existingconfig.LastUBLSalesInvoiceID = kingconfig.LastUBLSalesInvoiceID;
                    existingconfig.LocatiePDFScanBestanden = kingconfig.LocatiePDFScanBestanden;
                    existingconfig.LocatiePDFScanBestandenVerkoopfacturen = kingconfig.LocatiePDFScanBestandenVerkoopfacturen;
                    existingconfig.ProcessSalesInvoices = kingconfig.ProcessSalesInvoices;
                    existingconfig.SetDefaultTegenrekening = kingconfig.SetDefaultTegenrekening;
                    existingconfig.SetDefaultTegenrekeningSalesInvoice = kingconfig.SetDefaultTegenrekeningSalesInvoice;
                    existingconfig.SetMiscCreditor = kingconfig.SetMiscCreditor;
                    existingconfig.useCustomConfig = kingconfig.UseCustomConfig;
                    existingconfig.UseSystemDate = kingconfig.UseSystemDate;
                    existingconfig.AllowBlockInvoices = kingconfig.AllowBlockInvoices;

                    // KingWebserviceLocation and isEnabled sit in this block with the custom
                    // fields. Like the rest, they take the caller's value even when it is null.
                    existingconfig.KingWebserviceLocation = kingconfig.KingWebserviceLocation;
                    existingconfig.isEnabled = kingconfig.IsEnabled;

                    #endregion custom

                    #region koppelactiviteiten
                    existingconfig.KingJobNumberExportLedgers = kingconfig.KingJobNumberExportLedgers;
                    existingconfig.KingJobFoutLogLedgers = kingconfig.KingJobFoutLogLedgers;
                    #endregion

                    #region workflow
                    existingconfig.WorkflowMaxDays = kingconfig.WorkflowMaxDays;
                    existingconfig.WorkflowOverruleStatus = kingconfig.WorkflowOverruleStatus;
                    existingconfig.WorkflowKeepBlockWhenApproved = kingconfig.WorkflowKeepBlockWhenApproved;
                    existingconfig.EnableWorkflow = kingconfig.EnableWorkflow;
                    #endregion

                    #region BookingExport
                    existingconfig.ExportAsOneBG = kingconfig.ExportAsOneBG;
                    #endregion

                    #region ManualItemNumber
                    existingconfig.ManualItemNumber = kingconfig.ManualItemNumber;
                    existingconfig.ManualItemNumberDescription = kingconfig.ManualItemNumberDescription;
                    #endregion

                    #region SalesInvoiceSet
                    existingconfig.ManualItemNumberSalesInvoices = kingconfig.ManualItemNumberSalesInvoices;
                    existingconfig.ManualItemNumberDescriptionSalesInvoices = kingconfig.ManualItemNumberDescriptionSalesInvoices;
                    existingconfig.ManualItemNumberISExternalInvoiceID = kingconfig.ManualItemNumberISExternalInvoiceID;
                    existingconfig.SalesInvoiceStripKingNumber = kingconfig.SalesInvoiceStripKingNumber;
                    #endregion

                    #region VAT
                    existingconfig.NoneVATCompany = kingconfig.NoneVATCompany;
                    #endregion


                    #region Job Inistiators

                    existingconfig.ArchiveJobNumber = kingconfig.ArchiveJobNumber;
                    existingconfig.JournalJobNumber = kingconfig.JournalJobNumber;
                    existingconfig.CreditorJobNumber = kingconfig.CreditorJobNumber;
                    existingconfig.DebtorJobNumber = kingconfig.DebtorJobNumber;
                    existingconfig.LedgerJobNumber = kingconfig.LedgerJobNumber;
                    existingconfig.ProjectMutationJobNumber = kingconfig.ProjectMutationJobNumber;
                    #endregion

                    #region Webservice

                    existingconfig.KingWebservicePort = kingconfig.KingWebservicePort;
                    #endregion

                    #region PaymentDiscounts
                    existingconfig.ProcessPaymentDiscounts = kingconfig.ProcessPaymentDiscounts;
                    existingconfig.PaymentDiscountDefaultDescription = kingconfig.PaymentDiscountDefaultDescription;
                    existingconfig.PaymentCreditReductionDefaultDescription = kingconfig.PaymentCreditReductionDefaultDescription;
                    #endregion

                    #region GAccounts
                    existingconfig.ProcessGAccounts = kingconfig.ProcessGAccounts;
                    existingconfig.ProcessUBLInvoices = kingconfig.ProcessUBLInvoices;
                    existingconfig.GAccountVRName = kingconfig.GAccountVRName;
                    existingconfig.GAccountPercentageVRName = kingconfig.GAccountPercentageVRName;
                    existingconfig.GAccountDefaultDescription = kingconfig.GAccountDefaultDescription;

                    existingconfig.SplitRowsVATIncluded = kingconfig.SplitRowsVATIncluded;
                    existingconfig.SplitRowsVATIncludedSalesInvoices = kingconfig.SplitRowsVATIncludedSalesInvoices;
                    #endregion

                    #region WorkflowTemporaryPDF
                    existingconfig.EnableWorkflowTemporaryPDFLocation = kingconfig.EnableWorkflowTemporaryPDFLocation;
                    existingconfig.WorkflowTemporaryPDFLocation = kingconfig.WorkflowTemporaryPDFLocation;
                    #endregion

                    #region PaymentDiscountTax
                    existingconfig.CalcPaymentDiscountOnTaxIncluded = kingconfig.CalcPaymentDiscountOnTaxIncluded;
                    #endregion

                    #region UBL
                    // The sync time is written directly here, bypassing the forward-only check in
                    // SaveLastInvoicePortalSync.
                    existingconfig.LastInvoicePortalSync = kingconfig.LastInvoicePortalSync;
                    existingconfig.UBLInvoiceLocation = kingconfig.UBLInvoiceLocation;
                    existingconfig.UBLSalesInvoiceLocation = kingconfig.UBLSalesInvoiceLocation;
                    existingconfig.InvoiceSharingUser = kingconfig.InvoiceSharingUser;
                    existingconfig.InvoiceSharingPassword = kingconfig.InvoiceSharingPassword;
                    existingconfig.InvoiceSharingApiKey = kingconfig.InvoiceSharingApiKey;
                    existingconfig.Go2UBLAccount = kingconfig.Go2UBLAccount;
                    existingconfig.Go2UBLKvK = kingconfig.Go2UBLKvK;
                    existingconfig.Go2UBLPassword = kingconfig.Go2UBLPassword;
                    existingconfig.StoreCoveUser = kingconfig.StoreCoveUser;
                    existingconfig.StoreCovePassword = kingconfig.StoreCovePassword;
                    existingconfig.StoreCoveApiKey = kingconfig.StoreCoveApiKey;

                    existingconfig.PortalInvoiceHotFolderLocation = kingconfig.PortalInvoiceHotFolderLocation;
                    existingconfig.PortalSalesInvoiceHotFolderLocation = kingconfig.PortalSalesInvoiceHotFolderLocation;
                    existingconfig.PortalInternetbankingLocation = kingconfig.PortalInternetbankingLocation;

                    #endregion

                    #region Matching
                    existingconfig.EnableOrderMatching = kingconfig.EnableOrderMatching;
                    // The ledger-named DAL fields are stored in the entity's ProjectMatching
                    // columns. These three lines must keep that pairing so that reads and writes
                    // agree.
                    existingconfig.EnableProjectMatching = kingconfig.EnableLedgerMatching;
                    existingconfig.ProjectMatchingLedgernumber = kingconfig.LedgerMatchingLedgernumber;
                    existingconfig.ProjectMatchingLedgernumberSalesInvoice = kingconfig.LedgerMatchingLedgernumberSalesInvoice;
                    existingconfig.EnableProjectMutations = kingconfig.EnableProjectMutations;
                    #endregion

                    #region Dev
                    existingconfig.WorkflowCommentRequired = kingconfig.WorkflowCommentRequired;
                    existingconfig.HideReferenceWhenBookingMade = kingconfig.HideReferenceWhenBookingMade;
                    #endregion

                    #region Warehouse

                    existingconfig.WarehouseDifferenceNotAllowed = kingconfig.WarehouseDifferenceNotAllowed;
                    existingconfig.WarehouseDifferenceLimit = kingconfig.WarehouseDifferenceLimit;
                    existingconfig.WarehouseEnterQuantities = kingconfig.WarehouseEnterQuantities;
                    #endregion

                    #region Webservice
                    existingconfig.WebserviceProtocol = kingconfig.WebserviceProtocol;
                    existingconfig.WebserviceVersion = kingconfig.WebserviceVersion;
                    existingconfig.PasswordOsp = kingconfig.PasswordOsp;
                    existingconfig.PasswordRemoveInvoice = kingconfig.PasswordRemoveInvoice;
                    existingconfig.PasswordTest = kingconfig.PasswordTest;
                    existingconfig.TempPDFLocationSELVINIAServer = kingconfig.TempPDFLocationSELVINIAServer;
                    existingconfig.AllowedToForwardInvoice = kingconfig.AllowedToForwardInvoice;

                    #endregion

                    #region WorkflowRemarks

                    existingconfig.ShowWorkflowRemarks = kingconfig.ShowWorkflowRemarks;
                    #endregion

                    #region WebDashboard
                    existingconfig.EditInvoiceInKing = kingconfig.EditInvoiceInKing;
                    existingconfig.EditApproversInDashboard = kingconfig.EditApproversInDashboard;
                    #endregion

                    #region SplitRows
                    existingconfig.SkipZeroSplitRow = kingconfig.SkipZeroSplitRow;
                    #endregion

                    #region Approvers
                    existingconfig.RequireMinimumOneApprover = kingconfig.RequireMinimumOneApprover;
                    existingconfig.ApproverCanAccessDashboard = kingconfig.ApproverCanAccessDashboard;
                    #endregion

                    #region Warehouse
                    existingconfig.WarehouseKingDagboekCode = kingconfig.WarehouseKingDagboekCode;
                    existingconfig.WarehouseReceiptMonths = kingconfig.WarehouseReceiptMonths;
                    #endregion

                    #region CustomDevAdmi
                    existingconfig.CustomDev_AdmiCode = kingconfig.CustomDev_AdmiCode;
                    existingconfig.CustomDev_VRBuyingLedgerNumber = kingconfig.CustomDev_VRBuyingLedgerNumber;
                    existingconfig.ExportInDateOrder = kingconfig.ExportInDateOrder;
                    #endregion

                    #region Warehouse
                    existingconfig.UseWarehouseReceiptDate = kingconfig.UseWarehouseReceiptDate;
                    existingconfig.WarehouseReceiptNumberInDescription = kingconfig.WarehouseReceiptNumberInDescription;
                    #endregion

                    #region RequiredFieldWarnings
                    existingconfig.WarnForRequiredFields = kingconfig.WarnForRequiredFields;
                    existingconfig.WarnForIBANRequired = kingconfig.WarnForIBANRequired;
                    existingconfig.WarnForVATRequired = kingconfig.WarnForVATRequired;
                    existingconfig.WarnForCompanyRequired = kingconfig.WarnForCompanyRequired;
                    #endregion

                    #region HideBookingDateFields
                    existingconfig.HideInvoiceBookingDateField = kingconfig.HideInvoiceBookingDateField;
                    existingconfig.HideInvoiceCostBookingDateField = kingconfig.HideInvoiceCostBookingDateField;
                    #endregion


                    #region PriceDifference
                    // PriceDiffLedgerNumber is written here, and ExportInDateOrder, its region
                    // partner on the DAL, is written in the CustomDevAdmi block above.
                    existingconfig.PriceDiffLedgerNumber = kingconfig.PriceDiffLedgerNumber;
                    #endregion

                    #region ProjectJournal
                    existingconfig.ProjectKingDagboekCode = kingconfig.ProjectKingDagboekCode;
                    #endregion

                }

                // Runs even when no row matched. With no tracked changes pending, SubmitChanges
                // sends nothing.
                context.SubmitChanges();
            }
            // Always true. Failures arrive only as exceptions from SubmitChanges.
            return true;
        }

        /// <summary>
        /// Sets only this counter on the row with this ID and commits, and an unknown ID does
        /// nothing. The int argument widens into the long? column, so this method cannot store
        /// values above int.MaxValue.
        /// </summary>
        public static void SaveLastInvoiceID(long KingConfigID, int LastInvoiceID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    existingconfig.LastInvoiceID = LastInvoiceID;
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Follows the same contract as SaveLastInvoiceID, for LastSalesInvoiceID.
        /// </summary>
        public static void SaveLastSalesInvoiceID(long KingConfigID, int LastSalesInvoiceID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    existingconfig.LastSalesInvoiceID = LastSalesInvoiceID;
                }
                // Called even when no row matched. In that case no change is pending and nothing
                // is written.
                context.SubmitChanges();
            }
        }

        /// <summary>
        /// Follows the same contract as SaveLastInvoiceID, for LastUBLInvoiceID. The commit happens
        /// only when the row exists.
        /// </summary>
        public static void SaveLastUBLInvoiceID(long KingConfigID, int LastUBLInvoiceID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    existingconfig.LastUBLInvoiceID = LastUBLInvoiceID;
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Follows the same contract as SaveLastInvoiceID, for LastUBLSalesInvoiceID. An unknown ID
        /// leaves the table unchanged.
        /// </summary>
        public static void SaveLastUBLSalesInvoiceID(long KingConfigID, int LastUBLSalesInvoiceID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    existingconfig.LastUBLSalesInvoiceID = LastUBLSalesInvoiceID;
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Moves the stored sync time forward and never back. For example, a stored null is
        /// compared as DateTime.MinValue, so any incoming time is saved. If 10:00 is stored, an
        /// incoming 09:30 leaves 10:00, while 10:30 replaces it. Unknown IDs do nothing.
        /// </summary>
        public static void SaveLastInvoicePortalSync(long KingConfigID, DateTime LastInvoicePortalSync)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    // The conditional swaps a null column for DateTime.MinValue before the lifted
                    // comparison. An incoming time equal to the stored one is not written.
                    if (LastInvoicePortalSync > (existingconfig.LastInvoicePortalSync == null ? DateTime.MinValue : existingconfig.LastInvoicePortalSync))
                        existingconfig.LastInvoicePortalSync = LastInvoicePortalSync;
                    // Commits even when the time was not newer. Nothing is pending in that case,
                    // so no statement goes out.
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Returns DateTime.MinValue both for an unknown ID and for a row whose sync time is null,
        /// so callers cannot tell the two apart. Any stored time comes back unchanged.
        /// </summary>
        public static DateTime GetLastInvoicePortalSync(long KingConfigID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(kingconfig => kingconfig.ID == KingConfigID).FirstOrDefault();
                // The nullable value reaches Convert.ToDateTime boxed, and a null becomes
                // DateTime.MinValue instead of throwing.
                if (existingconfig != null)
                    return Convert.ToDateTime(existingconfig.LastInvoicePortalSync);
            }
            return DateTime.MinValue;
        }


        /// <summary>
        /// Writes the flag and its start time together in one commit, and it is the only place
        /// either is written. The start time is overwritten on every call, including the call that
        /// clears the flag. Unknown IDs do nothing.
        /// </summary>
        public static void SaveImportInProgressStatus(long KingConfigID, bool ImportInProgress, DateTime ImportStartDateTime)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingconfig != null)
                {
                    existingconfig.ImportInProgress = ImportInProgress;
                    existingconfig.ImportStartDateTime = ImportStartDateTime;
                    context.SubmitChanges();
                }
            }
        }

        #endregion SaveAndDelete



        #region GetConfigurations

        /// <summary>
        /// Returns the ID of the row flagged isDefault, inserting one with fixed starting values
        /// when none exists. SingleOrDefault returns 0 when no row matches and throws
        /// InvalidOperationException if two rows carry the flag. CreateAdminConfiguration can then
        /// use the returned ID as its template.
        /// </summary>
        public static long CreateOrGetDefaultConfigurationID()
        {
            using (var context = DatabaseDAL.Context)
            {
                long defaultconfigID = context.GetTable<KingConfig>().Where(config => config.isDefault == true).Select(config => config.ID).SingleOrDefault();

                // Any positive ID counts as found. A result of 0, which SingleOrDefault gives when
                // no row matches, falls through to the insert below.
                if (defaultconfigID > 0)
                {
                    return defaultconfigID;
                }

                // The starting values for the default row are the code DEFAULT, the text
                // Omschrijving factuur, and false for every listed flag except isDefault,
                // isEnabled and EnableWorkflow. Columns not named here stay null. Later clones
                // copy whatever this row holds at the time they are made.
                KingConfig newConfig = new KingConfig()
                {
                    AdministratieCode = "DEFAULT",
                    UseSystemDate = false,
                    ProcessSalesInvoices = false,
                    SetDefaultTegenrekening = false,
                    SetDefaultTegenrekeningSalesInvoice = false,
                    AllowBlockInvoices = false,
                    ArchiefstukOpmerkingveld = "Omschrijving factuur",
                    isDefault = true,
                    useCustomConfig = false,
                    isEnabled = true,
                    EnableWorkflow = true
                };
                context.GetTable<KingConfig>().InsertOnSubmit(newConfig);
                context.SubmitChanges();
                // newConfig.ID is read only after SubmitChanges, which is when LINQ to SQL writes
                // a database-generated key back into the entity.
                return newConfig.ID;
            }
        }

        /// <summary>
        /// Inserts a KingConfig row for Administratiecode and returns it as a KingConfigDAL. With
        /// DefaultConfigID 0 it makes a bare active row. Otherwise it clones the row with that ID,
        /// so settings, credentials and job numbers start equal to the template's, except that the
        /// code is replaced, AdmiDescription is empty and isDefault is false. The four counters,
        /// LastInvoicePortalSync, CustomDev and the import status are not copied. An unknown
        /// template ID inserts nothing and returns an empty object with ID 0.
        /// </summary>
        public static KingConfigDAL CreateAdminConfiguration(long DefaultConfigID, string Administratiecode)
        {
            // Starts as an empty object so that the not-found path at the end still returns a
            // non-null value, with ID 0.
            KingConfigDAL newConfigCreated = new KingConfigDAL();

            using (var context = DatabaseDAL.Context)
            {
                // An ID of 0 means no template is used. Only this branch inserts without reading
                // another row first.
                if (DefaultConfigID == 0)
                {
                    // Only five columns are set. Every other setting, EnableWorkflow and
                    // ArchiefstukOpmerkingveld included, starts null rather than taking the
                    // default row's starting values.
                    KingConfig newConfig = new KingConfig()
                    {
                        Actief = true,
                        AdministratieCode = Administratiecode,
                        isDefault = false,
                        useCustomConfig = false,
                        isEnabled = true
                    };


                    try
                    {
                        context.GetTable<KingConfig>().InsertOnSubmit(newConfig);
                        context.SubmitChanges();
                    }
                    catch
                    {
                        // The catch only rethrows. The bare throw keeps the original stack trace,
                        // so an insert failure reaches the caller unchanged and no object is
                        // returned.
                        throw;
                    }
                    // Mirrors back only the columns set above, with ID read after the commit. All
                    // other properties of the result keep their CLR defaults.
                    newConfigCreated = new KingConfigDAL()
                    {
                        Actief = newConfig.Actief,
                        AdministratieCode = newConfig.AdministratieCode,
                        ID = newConfig.ID,
                        IsDefault = newConfig.isDefault,
                        UseCustomConfig = false,
                        IsEnabled = true
                    };

                    // Returns early so that the template lookup below runs only when a template ID
                    // was given.
                    return newConfigCreated;
                }

                // SingleOrDefault on the key yields null for an unknown template ID, which skips
                // the insert and leaves the empty result.
                KingConfig defaultconfig = context.GetTable<KingConfig>().Where(config => config.ID == DefaultConfigID).SingleOrDefault();
                if (defaultconfig != null)
                {
                    // A field-by-field copy of the template. It also carries file-name and
                    // location columns, such as the Bestandsnaam and Locatie entries,
                    // LocatieKingjobexe and the Location...XML entries, which have no
                    // KingConfigDAL property. They therefore reach the new row but not the
                    // returned object. The ProjectMatching columns are copied under their entity
                    // names.
                    KingConfig newConfig = new KingConfig()
                    {
                        Actief = defaultconfig.Actief,
                        AdministratieCode = Administratiecode,
                        AdmiDescription = string.Empty,
                        AllowNewRelations = defaultconfig.AllowNewRelations,
                        ArchiefstukOpmerkingveld = defaultconfig.ArchiefstukOpmerkingveld,
                        BestandsnaamCreditorExportbestand = defaultconfig.BestandsnaamCreditorExportbestand,
                        BestandsnaamDebtorExportbestand = defaultconfig.BestandsnaamDebtorExportbestand,
                        BestandsnaamDigitaalArchiefImportbestand = defaultconfig.BestandsnaamDigitaalArchiefImportbestand,
                        BestandsnaamJournaalImportbestand = defaultconfig.BestandsnaamJournaalImportbestand,
                        CustomBoekingsgangDescription = defaultconfig.CustomBoekingsgangDescription,
                        CustomDescription = defaultconfig.CustomDescription,
                        CustomDev_PDFLocation1 = defaultconfig.CustomDev_PDFLocation1,
                        CustomDev_XMLLocation1 = defaultconfig.CustomDev_XMLLocation1,
                        CustomJournalRowDescription = defaultconfig.CustomJournalRowDescription,
                        CustomPaymentDescription = defaultconfig.CustomPaymentDescription,
                        DefaultMiscCreditorSalesInvoice = defaultconfig.DefaultMiscCreditorSalesInvoice,
                        DefaultTegenrekening = defaultconfig.DefaultTegenrekening,
                        DefaultTegenrekeningSalesInvoice = defaultconfig.DefaultTegenrekeningSalesInvoice,
                        isDefault = false,
                        KingDagboekCode = defaultconfig.KingDagboekCode,
                        KingDagboekCodeVerkoopfacturen = defaultconfig.KingDagboekCodeVerkoopfacturen,
                        KingDigitaalArchiefCode = defaultconfig.KingDigitaalArchiefCode,
                        KingDigitaalArchiefsoortCodeSalesInvoice = defaultconfig.KingDigitaalArchiefsoortCodeSalesInvoice,
                        KingJobFoutLogCreditors = defaultconfig.KingJobFoutLogCreditors,
                        KingJobFoutLogDebtors = defaultconfig.KingJobFoutLogDebtors,
                        KingJobFoutlogDigitaalArchief = defaultconfig.KingJobFoutlogDigitaalArchief,
                        KingJobFoutlogJournaal = defaultconfig.KingJobFoutlogJournaal,
                        KingJobNumberExportCreditors = defaultconfig.KingJobNumberExportCreditors,
                        KingJobNumberExportDebtors = defaultconfig.KingJobNumberExportDebtors,
                        KingJobNummerDigitaalArchief = defaultconfig.KingJobNummerDigitaalArchief,
                        KingJobNummerJournaalposten = defaultconfig.KingJobNummerJournaalposten,
                        LocatieDigitaalArchiefXML = defaultconfig.LocatieDigitaalArchiefXML,
                        LocatieJournaalpostenXML = defaultconfig.LocatieJournaalpostenXML,
                        LocatieKingjobexe = defaultconfig.LocatieKingjobexe,
                        LocatiePDFScanBestanden = defaultconfig.LocatiePDFScanBestanden,
                        LocatiePDFScanBestandenVerkoopfacturen = defaultconfig.LocatiePDFScanBestandenVerkoopfacturen,
                        LocationNewCreditorXML = defaultconfig.LocationNewCreditorXML,
                        LocationNewDebtorXML = defaultconfig.LocationNewDebtorXML,
                        ProcessSalesInvoices = defaultconfig.ProcessSalesInvoices,
                        SetDefaultTegenrekening = defaultconfig.SetDefaultTegenrekening,
                        SetDefaultTegenrekeningSalesInvoice = defaultconfig.SetDefaultTegenrekeningSalesInvoice,
                        SetMiscCreditor = defaultconfig.SetMiscCreditor,
                        useCustomConfig = defaultconfig.useCustomConfig,
                        UseSystemDate = defaultconfig.UseSystemDate,
                        AllowBlockInvoices = defaultconfig.AllowBlockInvoices,
                        KingWebserviceLocation = defaultconfig.KingWebserviceLocation,
                        isEnabled = defaultconfig.isEnabled,
                        KingJobNumberExportLedgers = defaultconfig.KingJobNumberExportLedgers,
                        KingJobFoutLogLedgers = defaultconfig.KingJobFoutLogLedgers,
                        LocationNewLedgerXML = defaultconfig.LocationNewLedgerXML,
                        BestandsnaamLedgerExportbestand = defaultconfig.BestandsnaamLedgerExportbestand,

                        WorkflowMaxDays = defaultconfig.WorkflowMaxDays,
                        WorkflowOverruleStatus = defaultconfig.WorkflowOverruleStatus,
                        WorkflowKeepBlockWhenApproved = defaultconfig.WorkflowKeepBlockWhenApproved,
                        EnableWorkflow = defaultconfig.EnableWorkflow,
                        ExportAsOneBG = defaultconfig.ExportAsOneBG,
                        ManualItemNumber = defaultconfig.ManualItemNumber,
                        ManualItemNumberDescription = defaultconfig.ManualItemNumberDescription,

                        ManualItemNumberSalesInvoices = defaultconfig.ManualItemNumberSalesInvoices,
                        ManualItemNumberDescriptionSalesInvoices = defaultconfig.ManualItemNumberDescriptionSalesInvoices,

                        ManualItemNumberISExternalInvoiceID = defaultconfig.ManualItemNumberISExternalInvoiceID,
                        SalesInvoiceStripKingNumber = defaultconfig.SalesInvoiceStripKingNumber,

                        NoneVATCompany = defaultconfig.NoneVATCompany,

                        ArchiveJobNumber = defaultconfig.ArchiveJobNumber,
                        JournalJobNumber = defaultconfig.JournalJobNumber,
                        CreditorJobNumber = defaultconfig.CreditorJobNumber,
                        DebtorJobNumber = defaultconfig.DebtorJobNumber,
                        LedgerJobNumber = defaultconfig.LedgerJobNumber,
                        ProjectMutationJobNumber = defaultconfig.ProjectMutationJobNumber,

                        KingWebservicePort = defaultconfig.KingWebservicePort,

                        ProcessPaymentDiscounts = defaultconfig.ProcessPaymentDiscounts,
                        PaymentDiscountDefaultDescription = defaultconfig.PaymentDiscountDefaultDescription,
                        PaymentCreditReductionDefaultDescription = defaultconfig.PaymentCreditReductionDefaultDescription,

                        ProcessGAccounts = defaultconfig.ProcessGAccounts,
                        ProcessUBLInvoices = defaultconfig.ProcessUBLInvoices,
                        GAccountVRName = defaultconfig.GAccountVRName,
                        GAccountPercentageVRName = defaultconfig.GAccountPercentageVRName,
                        GAccountDefaultDescription = defaultconfig.GAccountDefaultDescription,

                        SplitRowsVATIncluded = defaultconfig.SplitRowsVATIncluded,
                        SplitRowsVATIncludedSalesInvoices = defaultconfig.SplitRowsVATIncludedSalesInvoices,

                        EnableWorkflowTemporaryPDFLocation = defaultconfig.EnableWorkflowTemporaryPDFLocation,
                        WorkflowTemporaryPDFLocation = defaultconfig.WorkflowTemporaryPDFLocation,

                        CalcPaymentDiscountOnTaxIncluded = defaultconfig.CalcPaymentDiscountOnTaxIncluded,

                        UBLInvoiceLocation = defaultconfig.UBLInvoiceLocation,
                        UBLSalesInvoiceLocation = defaultconfig.UBLSalesInvoiceLocation,
                        InvoiceSharingUser = defaultconfig.InvoiceSharingUser,
                        InvoiceSharingPassword = defaultconfig.InvoiceSharingPassword,
                        InvoiceSharingApiKey = defaultconfig.InvoiceSharingApiKey,
                        Go2UBLAccount = defaultconfig.Go2UBLAccount,
                        Go2UBLKvK = defaultconfig.Go2UBLKvK,
                        Go2UBLPassword = defaultconfig.Go2UBLPassword,
                        StoreCoveUser = defaultconfig.StoreCoveUser,
                        StoreCovePassword = defaultconfig.StoreCovePassword,
                        StoreCoveApiKey = defaultconfig.StoreCoveApiKey,

                        PortalInvoiceHotFolderLocation = defaultconfig.PortalInvoiceHotFolderLocation,
                        PortalSalesInvoiceHotFolderLocation = defaultconfig.PortalSalesInvoiceHotFolderLocation,
                        PortalInternetbankingLocation = defaultconfig.PortalInternetbankingLocation,

                        EnableOrderMatching = defaultconfig.EnableOrderMatching,
                        EnableProjectMatching = defaultconfig.EnableProjectMatching,
                        ProjectMatchingLedgernumber = defaultconfig.ProjectMatchingLedgernumber,
                        ProjectMatchingLedgernumberSalesInvoice = defaultconfig.ProjectMatchingLedgernumberSalesInvoice,
                        EnableProjectMutations = defaultconfig.EnableProjectMutations,

                        WorkflowCommentRequired = defaultconfig.WorkflowCommentRequired,

                        HideReferenceWhenBookingMade = defaultconfig.HideReferenceWhenBookingMade,

                        WarehouseDifferenceNotAllowed = defaultconfig.WarehouseDifferenceNotAllowed,
                        WarehouseDifferenceLimit = defaultconfig.WarehouseDifferenceLimit,
                        WarehouseEnterQuantities = defaultconfig.WarehouseEnterQuantities,

                        WebserviceProtocol = defaultconfig.WebserviceProtocol,

                        WebserviceVersion = defaultconfig.WebserviceVersion,
                        PasswordOsp = defaultconfig.PasswordOsp,
                        PasswordRemoveInvoice = defaultconfig.PasswordRemoveInvoice,
                        PasswordTest = defaultconfig.PasswordTest,
                        TempPDFLocationSELVINIAServer = defaultconfig.TempPDFLocationSELVINIAServer,
                        AllowedToForwardInvoice = defaultconfig.AllowedToForwardInvoice,

                        ShowWorkflowRemarks = defaultconfig.ShowWorkflowRemarks,
                        EditInvoiceInKing = defaultconfig.EditInvoiceInKing,
                        EditApproversInDashboard = defaultconfig.EditApproversInDashboard,

                        SkipZeroSplitRow = defaultconfig.SkipZeroSplitRow,
                        
                        RequireMinimumOneApprover = defaultconfig.RequireMinimumOneApprover,
                        ApproverCanAccessDashboard = defaultconfig.ApproverCanAccessDashboard,

                        WarehouseKingDagboekCode = defaultconfig.WarehouseKingDagboekCode,
                        WarehouseReceiptMonths = defaultconfig.WarehouseReceiptMonths,

                        CustomDev_AdmiCode = defaultconfig.CustomDev_AdmiCode,
                        CustomDev_VRBuyingLedgerNumber = defaultconfig.CustomDev_VRBuyingLedgerNumber,
                        ExportInDateOrder = defaultconfig.ExportInDateOrder,

                        UseWarehouseReceiptDate = defaultconfig.UseWarehouseReceiptDate,
                        WarehouseReceiptNumberInDescription = defaultconfig.WarehouseReceiptNumberInDescription,

                        WarnForRequiredFields = defaultconfig.WarnForRequiredFields,
                        WarnForIBANRequired = defaultconfig.WarnForIBANRequired,
                        WarnForVATRequired = defaultconfig.WarnForVATRequired,
                        WarnForCompanyRequired = defaultconfig.WarnForCompanyRequired,

                        HideInvoiceBookingDateField = defaultconfig.HideInvoiceBookingDateField,
                        HideInvoiceCostBookingDateField = defaultconfig.HideInvoiceCostBookingDateField,

                        PriceDiffLedgerNumber = defaultconfig.PriceDiffLedgerNumber,

                        ProjectKingDagboekCode = defaultconfig.ProjectKingDagboekCode,

                        AnonimizeLogging = defaultconfig.AnonimizeLogging,
                    };
                    try
                    {
                        // The insert and the generated key both depend on this commit. If it
                        // fails, the catch below rethrows and the method ends without a result.
                        context.GetTable<KingConfig>().InsertOnSubmit(newConfig);
                        context.SubmitChanges();
                    }
                    catch
                    {
                        // Rethrown as is, so the caller sees the commit's own exception rather
                        // than an empty result.
                        throw;
                    }

                    // Mirrors the inserted row into the result and normalises nullable values on
                    // the way. WorkflowMaxDays goes through Convert.ToInt32,
                    // WarehouseReceiptMonths uses ?? 1 so that a null template value reads as 1,
                    // and AnonimizeLogging uses ?? false. The ProjectMatching columns come back as
                    // the LedgerMatching fields, and the counters stay null because they were
                    // never copied.
                    newConfigCreated = new KingConfigDAL()
                    {
                        Actief = newConfig.Actief,
                        AdmiDescription = newConfig.AdmiDescription,
                        AdministratieCode = newConfig.AdministratieCode,
                        AllowNewRelations = newConfig.AllowNewRelations,
                        ArchiefstukOpmerkingveld = newConfig.ArchiefstukOpmerkingveld,
                        CustomBoekingsgangDescription = newConfig.CustomBoekingsgangDescription,
                        CustomDescription = newConfig.CustomDescription,
                        CustomDev_PDFLocation1 = newConfig.CustomDev_PDFLocation1,
                        CustomDev_XMLLocation1 = newConfig.CustomDev_XMLLocation1,
                        CustomJournalRowDescription = newConfig.CustomJournalRowDescription,
                        CustomPaymentDescription = newConfig.CustomPaymentDescription,
                        DefaultMiscCreditorSalesInvoice = newConfig.DefaultMiscCreditorSalesInvoice,
                        DefaultTegenrekening = newConfig.DefaultTegenrekening,
                        DefaultTegenrekeningSalesInvoice = newConfig.DefaultTegenrekeningSalesInvoice,
                        ID = newConfig.ID,
                        IsDefault = false,
                        KingDagboekCode = newConfig.KingDagboekCode,
                        KingDagboekCodeVerkoopfacturen = newConfig.KingDagboekCodeVerkoopfacturen,
                        KingDigitaalArchiefCode = newConfig.KingDigitaalArchiefCode,
                        KingDigitaalArchiefsoortCodeSalesInvoice = newConfig.KingDigitaalArchiefsoortCodeSalesInvoice,
                        KingJobFoutLogCreditors = newConfig.KingJobFoutLogCreditors,
                        KingJobFoutLogDebtors = newConfig.KingJobFoutLogDebtors,
                        KingJobFoutlogDigitaalArchief = newConfig.KingJobFoutlogDigitaalArchief,
                        KingJobFoutlogJournaal = newConfig.KingJobFoutlogJournaal,
                        KingJobNumberExportCreditors = newConfig.KingJobNumberExportCreditors,
                        KingJobNumberExportDebtors = newConfig.KingJobNumberExportDebtors,
                        KingJobNummerDigitaalArchief = newConfig.KingJobNummerDigitaalArchief,
                        KingJobNummerJournaalposten = newConfig.KingJobNummerJournaalposten,
                        LocatiePDFScanBestanden = newConfig.LocatiePDFScanBestanden,
                        LocatiePDFScanBestandenVerkoopfacturen = newConfig.LocatiePDFScanBestandenVerkoopfacturen,
                        ProcessSalesInvoices = newConfig.ProcessSalesInvoices,
                        SetDefaultTegenrekening = newConfig.SetDefaultTegenrekening,
                        SetDefaultTegenrekeningSalesInvoice = newConfig.SetDefaultTegenrekeningSalesInvoice,
                        SetMiscCreditor = newConfig.SetMiscCreditor,
                        UseCustomConfig = newConfig.useCustomConfig,
                        UseSystemDate = newConfig.UseSystemDate,
                        AllowBlockInvoices = newConfig.AllowBlockInvoices,
                        KingWebserviceLocation = newConfig.KingWebserviceLocation,
                        IsEnabled = newConfig.isEnabled,
                        KingJobNumberExportLedgers = newConfig.KingJobNumberExportLedgers,
                        KingJobFoutLogLedgers = newConfig.KingJobFoutLogLedgers,

                        WorkflowMaxDays = Convert.ToInt32(newConfig.WorkflowMaxDays),
                        WorkflowOverruleStatus = newConfig.WorkflowOverruleStatus,
                        WorkflowKeepBlockWhenApproved = newConfig.WorkflowKeepBlockWhenApproved,
                        EnableWorkflow = newConfig.EnableWorkflow,

                        ExportAsOneBG = newConfig.ExportAsOneBG,

                        ManualItemNumber = newConfig.ManualItemNumber,
                        ManualItemNumberDescription = newConfig.ManualItemNumberDescription,

                        ManualItemNumberSalesInvoices = newConfig.ManualItemNumberSalesInvoices,
                        ManualItemNumberDescriptionSalesInvoices = newConfig.ManualItemNumberDescriptionSalesInvoices,

                        ManualItemNumberISExternalInvoiceID = newConfig.ManualItemNumberISExternalInvoiceID,

                        SalesInvoiceStripKingNumber = newConfig.SalesInvoiceStripKingNumber,

                        NoneVATCompany = newConfig.NoneVATCompany,

                        ArchiveJobNumber = newConfig.ArchiveJobNumber,
                        JournalJobNumber = newConfig.JournalJobNumber,
                        CreditorJobNumber = newConfig.CreditorJobNumber,
                        DebtorJobNumber = newConfig.DebtorJobNumber,
                        LedgerJobNumber = newConfig.LedgerJobNumber,
                        ProjectMutationJobNumber = newConfig.ProjectMutationJobNumber,

                        KingWebservicePort = newConfig.KingWebservicePort,

                        ProcessPaymentDiscounts = newConfig.ProcessPaymentDiscounts,
                        PaymentDiscountDefaultDescription = newConfig.PaymentDiscountDefaultDescription,
                        PaymentCreditReductionDefaultDescription = newConfig.PaymentCreditReductionDefaultDescription,

                        ProcessGAccounts = newConfig.ProcessGAccounts,
                        ProcessUBLInvoices = newConfig.ProcessUBLInvoices,
                        GAccountVRName = newConfig.GAccountVRName,
                        GAccountPercentageVRName = newConfig.GAccountPercentageVRName,
                        GAccountDefaultDescription = newConfig.GAccountDefaultDescription,

                        SplitRowsVATIncluded = newConfig.SplitRowsVATIncluded,
                        SplitRowsVATIncludedSalesInvoices = newConfig.SplitRowsVATIncludedSalesInvoices,

                        EnableWorkflowTemporaryPDFLocation = newConfig.EnableWorkflowTemporaryPDFLocation,
                        WorkflowTemporaryPDFLocation = newConfig.WorkflowTemporaryPDFLocation,

                        CalcPaymentDiscountOnTaxIncluded = newConfig.CalcPaymentDiscountOnTaxIncluded,

                        UBLInvoiceLocation = newConfig.UBLInvoiceLocation,
                        UBLSalesInvoiceLocation = newConfig.UBLSalesInvoiceLocation,
                        InvoiceSharingUser = newConfig.InvoiceSharingUser,
                        InvoiceSharingPassword = newConfig.InvoiceSharingPassword,
                        InvoiceSharingApiKey = newConfig.InvoiceSharingApiKey,
                        Go2UBLAccount = newConfig.Go2UBLAccount,
                        Go2UBLKvK = newConfig.Go2UBLKvK,
                        Go2UBLPassword = newConfig.Go2UBLPassword,
                        StoreCoveUser = newConfig.StoreCoveUser,
                        StoreCovePassword = newConfig.StoreCovePassword,
                        StoreCoveApiKey = newConfig.StoreCoveApiKey,

                        PortalInvoiceHotFolderLocation = newConfig.PortalInvoiceHotFolderLocation,
                        PortalSalesInvoiceHotFolderLocation = newConfig.PortalSalesInvoiceHotFolderLocation,
                        PortalInternetbankingLocation = newConfig.PortalInternetbankingLocation,

                        EnableOrderMatching = newConfig.EnableOrderMatching,
                        EnableLedgerMatching = newConfig.EnableProjectMatching,
                        LedgerMatchingLedgernumber = newConfig.ProjectMatchingLedgernumber,
                        LedgerMatchingLedgernumberSalesInvoice = newConfig.ProjectMatchingLedgernumberSalesInvoice,
                        EnableProjectMutations = newConfig.EnableProjectMutations,

                        WorkflowCommentRequired = newConfig.WorkflowCommentRequired,

                        HideReferenceWhenBookingMade = newConfig.HideReferenceWhenBookingMade,

                        WarehouseDifferenceNotAllowed = newConfig.WarehouseDifferenceNotAllowed,
                        WarehouseDifferenceLimit = newConfig.WarehouseDifferenceLimit,
                        WarehouseEnterQuantities = newConfig.WarehouseEnterQuantities,

                        WebserviceProtocol = newConfig.WebserviceProtocol,
                        WebserviceVersion = newConfig.WebserviceVersion,
                        PasswordOsp = newConfig.PasswordOsp,
                        PasswordRemoveInvoice = newConfig.PasswordRemoveInvoice,
                        PasswordTest = newConfig.PasswordTest,
                        TempPDFLocationSELVINIAServer = newConfig.TempPDFLocationSELVINIAServer,
                        AllowedToForwardInvoice = newConfig.AllowedToForwardInvoice,

                        ShowWorkflowRemarks = newConfig.ShowWorkflowRemarks,
                        EditInvoiceInKing = newConfig.EditInvoiceInKing,
                        EditApproversInDashboard = newConfig.EditApproversInDashboard,

                        SkipZeroSplitRow = newConfig.SkipZeroSplitRow,
                        
                        RequireMinimumOneApprover = newConfig.RequireMinimumOneApprover,
                        ApproverCanAccessDashboard = newConfig.ApproverCanAccessDashboard,

                        WarehouseKingDagboekCode = newConfig.WarehouseKingDagboekCode,
                        WarehouseReceiptMonths = Convert.ToInt32(newConfig.WarehouseReceiptMonths ?? 1), 

                        CustomDev_AdmiCode = newConfig.CustomDev_AdmiCode,
                        CustomDev_VRBuyingLedgerNumber = newConfig.CustomDev_VRBuyingLedgerNumber,

                        ExportInDateOrder = newConfig.ExportInDateOrder,

                        UseWarehouseReceiptDate = newConfig.UseWarehouseReceiptDate,
                        WarehouseReceiptNumberInDescription = newConfig.WarehouseReceiptNumberInDescription,

                        WarnForRequiredFields = newConfig.WarnForRequiredFields,
                        WarnForIBANRequired = newConfig.WarnForIBANRequired,
                        WarnForVATRequired = newConfig.WarnForVATRequired,
                        WarnForCompanyRequired = newConfig.WarnForCompanyRequired,

                        HideInvoiceBookingDateField = newConfig.HideInvoiceBookingDateField,
                        HideInvoiceCostBookingDateField = newConfig.HideInvoiceCostBookingDateField,
                        PriceDiffLedgerNumber = newConfig.PriceDiffLedgerNumber,

                        ProjectKingDagboekCode = newConfig.ProjectKingDagboekCode,

                        AnonimizeLogging = newConfig.AnonimizeLogging ?? false,
                    };
                }
                // Reached both by the clone path and by the not-found path. The template-less path
                // returned earlier.
                return newConfigCreated;
            }
        }

        /// <summary>
        /// Lists active configurations sorted by AdministratieCode, filling 36 fields of each
        /// KingConfigDAL. With a positive UserID it returns the rows that user reaches through
        /// UserAccess; with 0 or less it returns every active non-default row. The fields that are
        /// not filled stay null or zero, so passing one of these objects to SaveConfiguration would
        /// blank those columns.
        /// </summary>
        public static List<KingConfigDAL> GetActiveAdminKingConfigs(long UserID)
        {
            List<KingConfigDAL> newconfig = new List<KingConfigDAL>();
            using (var context = DatabaseDAL.Context)
            {
                // Positive IDs take the per-user path. Zero and negative values take the branch
                // below, which ignores UserAccess completely.
                if (UserID > 0)
                {
                    try
                    {
                        // The join yields one result per matching UserAccess record. The user
                        // qualifies if any of AccessConfig, WorkflowApprover or ManageWorkflow is
                        // true, and null flags count as not granted. Unlike the other branch, this
                        // one does not exclude the default row, so a user with access to it sees
                        // it as well.
                        newconfig = (from config in context.GetTable<KingConfig>()
                                     join useraccess in context.GetTable<UserAccess>() on config.ID equals useraccess.KingConfigID
                                     orderby config.AdministratieCode
                                     where config.Actief == true && useraccess.UserID == UserID && (useraccess.AccessConfig == true || useraccess.WorkflowApprover == true || useraccess.ManageWorkflow == true)
                                     select config
                                         into x
                                     select new KingConfigDAL
                                         {
                                             #region normal settings - Configuratie
                                             // Must stay identical to the projection in the other
                                             // branch so that both callers receive the same shape.
                                             // AnonimizeLogging ?? false keeps the non-nullable
                                             // property valid when the column is null.
                                             ID = x.ID,
                                             Actief = x.Actief,
                                             AdmiDescription = x.AdmiDescription,
                                             AdministratieCode = x.AdministratieCode,
                                             CustomDev = x.CustomDev,
                                             CustomDev_PDFLocation1 = x.CustomDev_PDFLocation1,
                                             CustomDev_XMLLocation1 = x.CustomDev_XMLLocation1,
                                             LastInvoiceID = x.LastInvoiceID,
                                             LastSalesInvoiceID = x.LastSalesInvoiceID,
                                             LastUBLInvoiceID = x.LastUBLInvoiceID,
                                             LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID,
                                             LocatiePDFScanBestanden = x.LocatiePDFScanBestanden,
                                             LocatiePDFScanBestandenVerkoopfacturen = x.LocatiePDFScanBestandenVerkoopfacturen,
                                             IsDefault = x.isDefault,
                                             UseCustomConfig = x.useCustomConfig,
                                             IsEnabled = x.isEnabled,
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
                                             AnonimizeLogging = x.AnonimizeLogging ?? false
                                             #endregion
                                         }).ToList();

                        // ToList runs the query while the context is still open. Returning the
                        // deferred query instead would fail once the using block has disposed the
                        // context.
                        return newconfig;
                    }
                    catch
                    {
                        // The bare throw passes query failures up with their original stack and
                        // returns no partial list.
                        throw;
                    }
                }
                else
                {
                    try
                    {
                        // isDefault == null is tested explicitly because SQL treats a comparison
                        // with null as not true. A test for false alone would drop rows whose flag
                        // was never set, including every template-less row from
                        // CreateAdminConfiguration that has no value there.
                        newconfig = (from config in context.GetTable<KingConfig>()
                                     orderby config.AdministratieCode
                                     where config.Actief == true && (config.isDefault == false || config.isDefault == null)
                                     select config
                                         into x
                                         select new KingConfigDAL
                                         {
                                             #region normal settings - Configuratie
                                             // Same 36 fields as the per-user branch. A field
                                             // added to one projection should be added to the
                                             // other.
                                             ID = x.ID,
                                             Actief = x.Actief,
                                             AdmiDescription = x.AdmiDescription,
                                             AdministratieCode = x.AdministratieCode,
                                             CustomDev = x.CustomDev,
                                             CustomDev_PDFLocation1 = x.CustomDev_PDFLocation1,
                                             CustomDev_XMLLocation1 = x.CustomDev_XMLLocation1,
                                             LastInvoiceID = x.LastInvoiceID,
                                             LastSalesInvoiceID = x.LastSalesInvoiceID,
                                             LastUBLInvoiceID = x.LastUBLInvoiceID,
                                             LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID,
                                             LocatiePDFScanBestanden = x.LocatiePDFScanBestanden,
                                             LocatiePDFScanBestandenVerkoopfacturen = x.LocatiePDFScanBestandenVerkoopfacturen,
                                             IsDefault = x.isDefault,
                                             UseCustomConfig = x.useCustomConfig,
                                             IsEnabled = x.isEnabled,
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
                                             AnonimizeLogging = x.AnonimizeLogging ?? false
                                             #endregion
                                         }).ToList();

                        // Materialised inside the using block for the same reason as the per-user
                        // branch.
                        return newconfig;
                    }
                    catch
                    {
                        throw;
                    }
                }
            }
        }

        #region AdminConfigurations

        #region Algemeen

        /// <summary>
        /// Runs synchronously and returns a bool, not a Task. It sets only AdmiDescription on the
        /// row and commits, and returns true even when the ID matches no row.
        /// </summary>
        public static bool UpdateKingAdmiDescriptionAsync(long KingConfigID, string AdmiDescription)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingadminkingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingadminkingconfig != null)
                {
                    existingadminkingconfig.AdmiDescription = AdmiDescription;
                    context.SubmitChanges();
                }
            }
            return true;
        }

        /// <summary>
        /// Stores JobNumber in the single column chosen by JobType and commits, leaving the row's
        /// other job numbers untouched. Returns true whether or not the ID exists, and runs
        /// synchronously.
        /// </summary>
        public static bool UpdateKingJobNumberAsync(long KingConfigID, SELVINIA.Enums.Enums.KingJobType JobType, string JobNumber)
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingadminkingconfig = context.GetTable<KingConfig>().Where(change => change.ID == KingConfigID).FirstOrDefault();
                if (existingadminkingconfig != null)
                {
                    // Each listed case writes its own column; for example, KingJobType.Ledger goes
                    // to LedgerJobNumber. A value with no case here leaves the row unchanged, and
                    // the SubmitChanges that follows then has nothing to send.
                    switch (JobType)
                    {
                        case SELVINIA.Enums.Enums.KingJobType.Archive:
                            existingadminkingconfig.ArchiveJobNumber = JobNumber;
                            break;
                        case SELVINIA.Enums.Enums.KingJobType.Journal:
                            existingadminkingconfig.JournalJobNumber = JobNumber;
                            break;
                        case SELVINIA.Enums.Enums.KingJobType.Creditor:
                            existingadminkingconfig.CreditorJobNumber = JobNumber;
                            break;
                        case SELVINIA.Enums.Enums.KingJobType.Debtor:
                            existingadminkingconfig.DebtorJobNumber = JobNumber;
                            break;
                        case SELVINIA.Enums.Enums.KingJobType.Ledger:
                            existingadminkingconfig.LedgerJobNumber = JobNumber;
                            break;
                        case SELVINIA.Enums.Enums.KingJobType.ProjectMutation:
                            existingadminkingconfig.ProjectMutationJobNumber = JobNumber;
                            break;
                    }
                    context.SubmitChanges();
                }
            }
            return true;
        }
        #endregion Algemeen

        /// <summary>
        /// Reads one configuration with every field that SaveConfiguration writes filled in, so the
        /// result can be edited and saved back. Returns null for an unknown ID, because the
        /// FirstOrDefault result replaces the empty object created first. AnonimizeLogging is not
        /// projected and reads false whatever the column holds.
        /// </summary>
        public static KingConfigDAL GetAdminKingConfig(long KingConfigID)
        {
            // This initial object is always overwritten by the query result, null included, so
            // callers never receive it.
            KingConfigDAL newconfig = new KingConfigDAL();

            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // The filter and projection form a single query. FirstOrDefault executes it
                    // while the context is open and takes at most one row.
                    newconfig = (from config in context.GetTable<KingConfig>().Where(config => config.ID == KingConfigID)
                                 select new KingConfigDAL
                                 {
                                     #region normal settings - Configuratie
                                     // A few nullable columns are normalised here.
                                     // ImportStartDateTime falls back to SqlDateTime.MinValue,
                                     // WarehouseReceiptMonths to 1, and WorkflowMaxDays and
                                     // several flags pass through Convert. The LedgerMatching
                                     // fields are filled from the ProjectMatching columns.
                                     ID = config.ID,
                                     Actief = config.Actief,
                                     AdmiDescription = config.AdmiDescription,
                                     AdministratieCode = config.AdministratieCode,
                                     ArchiefstukOpmerkingveld = config.ArchiefstukOpmerkingveld,
                                     CustomBoekingsgangDescription = config.CustomBoekingsgangDescription,
                                     CustomDescription = config.CustomDescription,
                                     CustomJournalRowDescription = config.CustomJournalRowDescription,
                                     CustomPaymentDescription = config.CustomPaymentDescription,
                                     DefaultTegenrekening = config.DefaultTegenrekening,
                                     KingDigitaalArchiefCode = config.KingDigitaalArchiefCode,
                                     KingJobFoutlogDigitaalArchief = config.KingJobFoutlogDigitaalArchief,
                                     KingJobFoutlogJournaal = config.KingJobFoutlogJournaal,
                                     KingJobNummerDigitaalArchief = config.KingJobNummerDigitaalArchief,
                                     KingJobNummerJournaalposten = config.KingJobNummerJournaalposten,
                                     LocatiePDFScanBestanden = config.LocatiePDFScanBestanden,
                                     SetDefaultTegenrekening = config.SetDefaultTegenrekening,
                                     SetMiscCreditor = config.SetMiscCreditor,
                                     UseSystemDate = config.UseSystemDate,


                                     #endregion normal settings - Configuratie

                                     #region normal settings - Systeem
                                     ImportInProgress = config.ImportInProgress,
                                     ImportStartDateTime = (config.ImportStartDateTime ?? (DateTime)System.Data.SqlTypes.SqlDateTime.MinValue),
                                     #endregion normal settings - Systeem

                                     #region normal settings - Development
                                     CustomDev = config.CustomDev,
                                     CustomDev_PDFLocation1 = config.CustomDev_PDFLocation1,
                                     CustomDev_XMLLocation1 = config.CustomDev_XMLLocation1,

                                     #endregion normal settings - Development

                                     #region normal settings - Inkoopfactuur


                                     KingDagboekCode = config.KingDagboekCode,
                                     #endregion normal settings - Inkoopfactuur

                                     #region sales settings - Verkoopfactuur
                                     KingDagboekCodeVerkoopfacturen = config.KingDagboekCodeVerkoopfacturen,
                                     LocatiePDFScanBestandenVerkoopfacturen = config.LocatiePDFScanBestandenVerkoopfacturen,
                                     DefaultMiscCreditorSalesInvoice = config.DefaultMiscCreditorSalesInvoice,
                                     SetDefaultTegenrekeningSalesInvoice = config.SetDefaultTegenrekeningSalesInvoice,
                                     DefaultTegenrekeningSalesInvoice = config.DefaultTegenrekeningSalesInvoice,
                                     ProcessSalesInvoices = config.ProcessSalesInvoices,
                                     KingDigitaalArchiefsoortCodeSalesInvoice = config.KingDigitaalArchiefsoortCodeSalesInvoice,
                                     #endregion sales settings - Verkoopfactuur

                                     #region normal settings - Koppelactiviteiten
                                     KingJobNumberExportCreditors = config.KingJobNumberExportCreditors,
                                     KingJobFoutLogCreditors = config.KingJobFoutLogCreditors,
                                     KingJobNumberExportDebtors = config.KingJobNumberExportDebtors,
                                     KingJobFoutLogDebtors = config.KingJobFoutLogDebtors,
                                     AllowNewRelations = config.AllowNewRelations,
                                     #endregion normal settings - Koppelactiviteiten

                                     #region ubl invoice settings
                                     LastInvoiceID = config.LastInvoiceID,
                                     LastSalesInvoiceID = config.LastSalesInvoiceID,
                                     LastUBLInvoiceID = config.LastUBLInvoiceID,
                                     LastUBLSalesInvoiceID = config.LastUBLSalesInvoiceID,
                                     IsDefault = config.isDefault,
                                     UseCustomConfig = config.useCustomConfig,
                                     AllowBlockInvoices = config.AllowBlockInvoices,
                                     KingWebserviceLocation = config.KingWebserviceLocation,
                                     IsEnabled = config.isEnabled,
                                     #endregion

                                     #region Project
                                     KingJobNumberExportLedgers = config.KingJobNumberExportLedgers,
                                     KingJobFoutLogLedgers = config.KingJobFoutLogLedgers,
                                     #endregion

                                     #region Workflow
                                     WorkflowMaxDays = Convert.ToInt32(config.WorkflowMaxDays),
                                     WorkflowOverruleStatus = Convert.ToBoolean(config.WorkflowOverruleStatus),
                                     WorkflowKeepBlockWhenApproved = Convert.ToBoolean(config.WorkflowKeepBlockWhenApproved),
                                     EnableWorkflow = Convert.ToBoolean(config.EnableWorkflow),
                                     #endregion

                                     #region BookingExport
                                     ExportAsOneBG = Convert.ToBoolean(config.ExportAsOneBG),
                                     #endregion

                                     #region ManualItemNumber
                                     ManualItemNumber = config.ManualItemNumber,
                                     ManualItemNumberDescription = config.ManualItemNumberDescription,
                                     #endregion

                                     #region SalesInvoiceSet
                                     ManualItemNumberSalesInvoices = config.ManualItemNumberSalesInvoices,
                                     ManualItemNumberDescriptionSalesInvoices = config.ManualItemNumberDescriptionSalesInvoices,
                                     ManualItemNumberISExternalInvoiceID = config.ManualItemNumberISExternalInvoiceID,
                                     SalesInvoiceStripKingNumber = Convert.ToBoolean(config.SalesInvoiceStripKingNumber),
                                     #endregion

                                     #region VAT
                                     NoneVATCompany = config.NoneVATCompany,
                                     #endregion

                                     #region JobInistiators
                                     ArchiveJobNumber = config.ArchiveJobNumber,
                                     JournalJobNumber = config.JournalJobNumber,
                                     CreditorJobNumber = config.CreditorJobNumber,
                                     DebtorJobNumber = config.DebtorJobNumber,
                                     LedgerJobNumber = config.LedgerJobNumber,
                                     ProjectMutationJobNumber = config.ProjectMutationJobNumber,
                                     #endregion

                                     #region Webservice
                                     KingWebservicePort = config.KingWebservicePort,
                                     #endregion

                                     #region PaymentDiscounts
                                     ProcessPaymentDiscounts = Convert.ToBoolean(config.ProcessPaymentDiscounts),
                                     PaymentDiscountDefaultDescription = config.PaymentDiscountDefaultDescription,
                                     PaymentCreditReductionDefaultDescription = config.PaymentCreditReductionDefaultDescription,
                                     #endregion

                                     #region GAccounts
                                     ProcessGAccounts = Convert.ToBoolean(config.ProcessGAccounts),
                                     ProcessUBLInvoices = Convert.ToBoolean(config.ProcessUBLInvoices),
                                     GAccountVRName = config.GAccountVRName,
                                     GAccountPercentageVRName = config.GAccountPercentageVRName,
                                     GAccountDefaultDescription = config.GAccountDefaultDescription,

                                     SplitRowsVATIncluded = Convert.ToBoolean(config.SplitRowsVATIncluded),
                                     SplitRowsVATIncludedSalesInvoices = Convert.ToBoolean(config.SplitRowsVATIncludedSalesInvoices),
                                     #endregion

                                     #region WorkflowTemporaryPDF
                                     EnableWorkflowTemporaryPDFLocation = Convert.ToBoolean(config.EnableWorkflowTemporaryPDFLocation),
                                     WorkflowTemporaryPDFLocation = config.WorkflowTemporaryPDFLocation,
                                     #endregion

                                     #region PaymentDiscountTax
                                     CalcPaymentDiscountOnTaxIncluded = config.CalcPaymentDiscountOnTaxIncluded,
                                     #endregion

                                     #region UBL
                                     LastInvoicePortalSync = config.LastInvoicePortalSync,
                                     UBLInvoiceLocation = config.UBLInvoiceLocation,
                                     UBLSalesInvoiceLocation = config.UBLSalesInvoiceLocation,
                                     InvoiceSharingUser = config.InvoiceSharingUser,
                                     InvoiceSharingPassword = config.InvoiceSharingPassword,
                                     InvoiceSharingApiKey = config.InvoiceSharingApiKey,
                                     Go2UBLAccount = config.Go2UBLAccount,
                                     Go2UBLKvK = config.Go2UBLKvK,
                                     Go2UBLPassword = config.Go2UBLPassword,
                                     StoreCoveUser = config.StoreCoveUser,
                                     StoreCovePassword = config.StoreCovePassword,
                                     StoreCoveApiKey = config.StoreCoveApiKey,

                                     PortalInvoiceHotFolderLocation = config.PortalInvoiceHotFolderLocation,
                                     PortalSalesInvoiceHotFolderLocation = config.PortalSalesInvoiceHotFolderLocation,
                                     PortalInternetbankingLocation = config.PortalInternetbankingLocation,

                                     #endregion

                                     #region Matching
                                     EnableOrderMatching = Convert.ToBoolean(config.EnableOrderMatching),
                                     EnableLedgerMatching = Convert.ToBoolean(config.EnableProjectMatching),
                                     LedgerMatchingLedgernumber = config.ProjectMatchingLedgernumber,
                                     LedgerMatchingLedgernumberSalesInvoice = config.ProjectMatchingLedgernumberSalesInvoice,
                                     EnableProjectMutations = config.EnableProjectMutations,
                                     #endregion

                                     #region Dev

                                     WorkflowCommentRequired = config.WorkflowCommentRequired,
                                     HideReferenceWhenBookingMade = config.HideReferenceWhenBookingMade,
                                     #endregion

                                     #region Warehouse

                                     WarehouseDifferenceNotAllowed = config.WarehouseDifferenceNotAllowed,
                                     WarehouseDifferenceLimit = config.WarehouseDifferenceLimit,
                                     WarehouseEnterQuantities = config.WarehouseEnterQuantities,
                                     #endregion

                                     #region Webservice
                                     WebserviceVersion = config.WebserviceVersion,
                                     WebserviceProtocol = config.WebserviceProtocol,
                                     PasswordOsp = config.PasswordOsp,
                                     PasswordRemoveInvoice = config.PasswordRemoveInvoice,
                                     PasswordTest = config.PasswordTest,
                                     TempPDFLocationSELVINIAServer = config.TempPDFLocationSELVINIAServer,
                                     AllowedToForwardInvoice = config.AllowedToForwardInvoice,
                                     #endregion

                                     #region WorkflowRemarks
                                     ShowWorkflowRemarks = config.ShowWorkflowRemarks,
                                     #endregion

                                     #region WebDashboard
                                     EditInvoiceInKing = config.EditInvoiceInKing,
                                     EditApproversInDashboard = config.EditApproversInDashboard,
                                     #endregion

                                     #region SplitRows

                                     SkipZeroSplitRow = config.SkipZeroSplitRow,

                                     #endregion

                                     #region Approvers

                                     RequireMinimumOneApprover = config.RequireMinimumOneApprover,
                                     ApproverCanAccessDashboard = config.ApproverCanAccessDashboard,
                                     #endregion

                                     #region Warehouse
                                     WarehouseKingDagboekCode = config.WarehouseKingDagboekCode,
                                     WarehouseReceiptMonths = Convert.ToInt32(config.WarehouseReceiptMonths ?? 1),
                                     #endregion

                                     #region CustomDevAdmi
                                    CustomDev_AdmiCode = config.CustomDev_AdmiCode,
                                    CustomDev_VRBuyingLedgerNumber = config.CustomDev_VRBuyingLedgerNumber,
                                    #endregion

                                    #region ExportOrder
                                    ExportInDateOrder = config.ExportInDateOrder,
                                    #endregion

                                     #region Warehouse
                                     UseWarehouseReceiptDate = config.UseWarehouseReceiptDate,
                                     WarehouseReceiptNumberInDescription = config.WarehouseReceiptNumberInDescription,
                                     #endregion

                                     #region RequiredFieldWarnings

                                     WarnForRequiredFields = config.WarnForRequiredFields,
                                     WarnForIBANRequired = config.WarnForIBANRequired,
                                     WarnForVATRequired = config.WarnForVATRequired,
                                     WarnForCompanyRequired = config.WarnForCompanyRequired,
                                     #endregion

                                     #region HideBookingDateFields

                                     HideInvoiceBookingDateField = config.HideInvoiceBookingDateField,
                                     HideInvoiceCostBookingDateField = config.HideInvoiceCostBookingDateField,
                                     #endregion

                                     #region PriceDifference
                                     PriceDiffLedgerNumber = config.PriceDiffLedgerNumber,
                                     #endregion

                                     #region ProjectJournal
                                    ProjectKingDagboekCode = config.ProjectKingDagboekCode,
                                    #endregion
                                }).FirstOrDefault();

                }
                catch
                {
                    // Rethrows without wrapping, so a query or mapping failure reaches the caller
                    // with its original stack.
                    throw;
                }
            }
            // Either the filled object or null. The empty starting object never gets this far.
            return newconfig;
        }

        /// <summary>
        /// Returns the AdministratieCode of a row whose Go2UBLAccount equals the argument, or null
        /// when no row does. The query has no ordering, so if several administrations share the
        /// account, which one comes back is not fixed.
        /// </summary>
        public static string AzureADAccountSetForGo2UBL(string Go2UBLAzureADAccount)
        {
            using (var context = DatabaseDAL.Context)
            {
                var administratieCode = context.GetTable<KingConfig>().Where(kingconfig => kingconfig.Go2UBLAccount == Go2UBLAzureADAccount).Select(kingconfig => kingconfig.AdministratieCode).FirstOrDefault();
                return administratieCode;
            }
        }

        /// <summary>
        /// Works like AzureADAccountSetForGo2UBL but matches InvoiceSharingUser. It returns null
        /// when no administration uses the account, and an arbitrary match when several do.
        /// </summary>
        public static string InvoiceSharingAccountSet(string InvoiceSharingAccount)
        {
            using (var context = DatabaseDAL.Context)
            {
                var administratieCode = context.GetTable<KingConfig>().Where(kingconfig => kingconfig.InvoiceSharingUser == InvoiceSharingAccount).Select(kingconfig => kingconfig.AdministratieCode).FirstOrDefault();
                return administratieCode;
            }
        }

        /// <summary>
        /// Loads every row, writes the same code to each, and commits all updates in one
        /// SubmitChanges; an empty table does nothing. Rows inserted afterwards by
        /// CreateAdminConfiguration do not receive the code, because CustomDev is not copied there.
        /// </summary>
        public static bool SetExtraFunctionalityCode(string FunctionalityCode)
        {
            using (var context = DatabaseDAL.Context)
            {
                // The identity Select returns the whole table. ToList pulls each row into the
                // context so that the loop's assignments are tracked for the commit.
                var existingconfigs = context.GetTable<KingConfig>().Select(change => change).ToList();

                foreach (var existingconfig in existingconfigs)
                {
                    existingconfig.CustomDev = FunctionalityCode;
                }

                context.SubmitChanges();
            }
            return true;
        }

        /// <summary>
        /// Returns CustomDev from the first row the filter admits, with no ordering, or null when
        /// nothing matches. SetExtraFunctionalityCode writes every existing row alike, so rows
        /// present at that time all give the same value.
        /// </summary>
        public static string GetExtraFunctionalityCode()
        {
            using (var context = DatabaseDAL.Context)
            {
                var existingconfig = context.GetTable<KingConfig>().Where(change => (change.CustomDev != null || change.CustomDev.Trim() != "")).Select(change => change.CustomDev).FirstOrDefault();
                return existingconfig;
            }
        }

        /// <summary>
        /// SetAnonimizeLogging writes every row, so the first row tells; false without rows.
        /// </summary>
        public static bool GetAnonimizeLogging()
        {
            using (var context = DatabaseDAL.Context)
            {
                // FirstOrDefault gives null both when the table is empty and when the first row's
                // column is null, and ?? turns either case into false.
                return context.GetTable<KingConfig>().Select(change => change.AnonimizeLogging).FirstOrDefault() ?? false;
            }
        }

        /// <summary>
        /// Writes the flag to every existing row in one commit, which is what lets
        /// GetAnonimizeLogging read any single row. Rows cloned later copy the flag from their
        /// template, while template-less rows start with null, which reads as false.
        /// </summary>
        public static bool SetAnonimizeLogging(bool AnonimizeLogging)
        {
            using (var context = DatabaseDAL.Context)
            {
                // Materialises all rows so that each assignment in the loop is tracked before the
                // single SubmitChanges.
                var existingconfigs = context.GetTable<KingConfig>().Select(change => change).ToList();

                foreach (var existingconfig in existingconfigs)
                {
                    existingconfig.AnonimizeLogging = AnonimizeLogging;
                }

                context.SubmitChanges();
            }
            return true;
        }

        #endregion AdminConfigurations

        #endregion GetConfigurations

        #endregion "staticmethods"
    }
}
