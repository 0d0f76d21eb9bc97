/*
 * Moves invoice rows between the BatchScannedInvoice table and InvoiceDAL objects, which serve
 * both as the data carrier and as the home of the static read and write methods. Each method that
 * touches the table takes a context from DatabaseDAL.Context inside a using block, so no context
 * is held between calls. Readers copy table columns into InvoiceDAL. They take amounts from the
 * decimal columns and fall back to older string columns through ConvertDecimalField. Writers look
 * a row up by ID, copy fields across and submit; after its commit, UpdateInvoice may pass old and
 * new values to ScanDataRedirect, which looks up the configuration's AdministratieCode and saves a
 * redirect. The isUsed and isUsedByID columns have their own pair of methods for listing and
 * setting them.
 */
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SQL;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Linq;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// Instances are plain property bags with no constructor logic or validation, so every member
    /// keeps its type default until a query or a caller sets it.
    /// </summary>
    public class InvoiceDAL
    {
        /// <summary>
        /// ApproveInvoiceList and the approval members further down (OriginalApprovalStatus to
        /// ApproveInvoiceID, KingAdministratieCode, hasPreviousUserApprovedInvoice,
        /// ContainsApproverComments, ApproverEdited, EditedByApproverID) are not set by any query
        /// in this class, so they keep their defaults unless a caller fills them.
        /// </summary>
        public List<ApproveInvoice> ApproveInvoiceList { get; set; }

        /// <summary>
        /// Key used by every lookup and update in this class; SaveInvoice ignores it and returns
        /// the key of the newly inserted row instead.
        /// </summary>
        public long ID { get; set; }

        /// <summary>
        /// A null, empty or whitespace value stops ScanDataRedirect from saving a redirect after a
        /// user edit.
        /// </summary>
        public string CreditorNumber { get; set; }

        public string WarehouseCreditorNumber { get; set; }

        public string CustomerName { get; set; }

        public string ExternalCustomerID { get; set; }

        public string ExternalInvoiceID { get; set; }

        /// <summary>
        /// Readers cast the int column straight to this nullable enum, so a stored number with no
        /// named member still comes through as that number; on save Convert.ToInt32 turns a null
        /// into 0.
        /// </summary>
        public Enums.Enums.InvoiceStatus? FactuurStatus { get; set; }

        /// <summary>
        /// Backing field that stays null until the setter runs, which is why objects built without
        /// assigning this property, as in GetInUseInvoiceIDList, return null rather than the
        /// fallback text.
        /// </summary>
        private string _InvoiceBookingDate;
        public string InvoiceBookingDate
        {
            get
            {
                return _InvoiceBookingDate;
            }
            set
            {
                // A null is replaced by DateTime.MinValue formatted with the current culture, so
                // once the setter has run the getter never returns null. Readers pass database
                // nulls through this setter, and SaveInvoice and UpdateInvoice write the property
                // back unchanged, so a null date that is read and then saved returns to the table
                // as that MinValue text.
                if (value == null) _InvoiceBookingDate = Convert.ToString(DateTime.MinValue); else _InvoiceBookingDate = value;
            }
        }

        private string _InvoiceCostBookingDate;
        public string InvoiceCostBookingDate
        {
            get
            {
                return _InvoiceCostBookingDate;
            }

            set
            {
                // Same rule as InvoiceBookingDate: a null becomes the culture-formatted
                // DateTime.MinValue text.
                if (value == null) _InvoiceCostBookingDate = Convert.ToString(DateTime.MinValue); else _InvoiceCostBookingDate = value;
            }
        }

        private string _InvoiceDate;
        public string InvoiceDate
        {
            get
            {
                return _InvoiceDate;
            }

            set
            {
                // Same null-to-MinValue-text rule, so a missing invoice date read from the table
                // comes back as text, not null.
                if (value == null) _InvoiceDate = Convert.ToString(DateTime.MinValue); else _InvoiceDate = value;
            }
        }

        public string InvoiceDescription { get; set; }

        private string _InvoiceDueDate;
        public string InvoiceDueDate
        {
            get
            {
                return _InvoiceDueDate;
            }

            set
            {
                // Same null-to-MinValue-text rule as the other date properties.
                if (value == null) _InvoiceDueDate = Convert.ToString(DateTime.MinValue); else _InvoiceDueDate = value;
            }
        }

        /// <summary>
        /// The amount properties are read through ConvertDecimalField and written to the Total,
        /// VATTarriff and VATTotal columns, never back to the string columns the readers can fall
        /// back on.
        /// </summary>
        public decimal? InvoiceTotal { get; set; }

        public decimal? InvoiceVATTarriff { get; set; }

        public decimal? InvoiceVATTotal { get; set; }

        public string JournalRowDescription { get; set; }

        public string ItemNumber { get; set; }

        /// <summary>
        /// Nullable here and in the table; where a plain number is needed, Convert.ToInt64 turns a
        /// null into 0.
        /// </summary>
        public long? KingConfigID { get; set; }

        public string KingVATCode { get; set; }

        public string LedgerNumber { get; set; }

        public string PaymentDescription { get; set; }

        public string PDFLocation { get; set; }

        public bool? SkipInvoice { get; set; }

        public bool? UseMiscCreditor { get; set; }

        public string VATNumber { get; set; }

        public string CurrencyCode { get; set; }

        public long? ImportUserID { get; set; }

        public long? EditUserID { get; set; }

        public long? ApproveUserID { get; set; }

        public long? ExportUserID { get; set; }

        /// <summary>
        /// isUsed and isUsedByID are written by UpdateInvoiceInUseStatus and UpdateInvoice and
        /// listed by GetInUseInvoiceIDList; SaveInvoice leaves them at the row defaults.
        /// </summary>
        public bool? isUsed { get; set; }

        public long? isUsedByID { get; set; }

        public bool? isApproved { get; set; }

        public string CustomXMLLocation { get; set; }

        public string InvoiceType { get; set; }

        public string DAIngelezen { get; set; }

        public string DAExternID { get; set; }

        public string FAIngelezen { get; set; }

        public string KingPDFLocation { get; set; }

        public bool? BlockInKing { get; set; }

        public string BlockInKingComments { get; set; }

        /// <summary>
        /// When this equals MatchNumberType.Btw, a user edit passed to UpdateInvoice records the
        /// old and new VAT number for a redirect.
        /// </summary>
        public int MatchNumberType { get; set; }

        public string OriginalApprovalStatus { get; set; }

        public string ApprovalStatus { get; set; }

        public DateTime ApproveBeforeDate { get; set; }

        public long ApproveInvoiceID { get; set; }

        public string KingAdministratieCode { get; set; }

        public string JournalrowReferenceNumber { get; set; }

        public bool? NotSureAboutVATCode { get; set; }

        public bool? isReadyForExport { get; set; }

        public bool hasPreviousUserApprovedInvoice { get; set; }

        public string TemporaryPDFLocation { get; set; }

        public string ProcessorQuestion { get; set; }

        public string UBLLocation { get; set; }

        public string ExcelLocation { get; set; }

        public bool? DirectDebitInvoice { get; set; }

        public bool ContainsApproverComments { get; set; }

        public bool ApproverEdited { get; set; }

        public long EditedByApproverID { get; set; }

        public string EditedFields { get; set; }

        /// <summary>
        /// Readers use GetValueOrDefault(0), so a null column shows as 0; UpdateInvoice compares
        /// this value with the stored nullable one to decide whether to redirect.
        /// </summary>
        public int CustomPaymentConditionType { get; set; }

        /// <summary>
        /// Data access layer for getting all relevant invoices
        /// </summary>
        /// <param name="KingConfigID">ID of the kingconfig</param>
        /// <param name="InvoiceType">Type of invoice</param>
        /// <param name="SELVINIAVersionType">Type of SELVINIA version this is</param>
        /// <returns>List of invoices</returns>
        public static List<InvoiceDAL> GetInvoicesByKingConfigID(int KingConfigID, string InvoiceType, string SELVINIAVersionType)
        {
            var result = new List<InvoiceDAL>();

            // The using block disposes the context whether the query succeeds or throws.
            using (var db = DatabaseDAL.Context)
            {
                try
                {
                    // Statuses 4, 6, 7 and 99 are always left out. UBL, ZENNEDEX and UBLSALES rows are
                    // returned whatever InvoiceType is passed, so the caller gets those types
                    // alongside the requested one.
                    result = (from invoice in db.GetTable<BatchScannedInvoice>()
                              where invoice.KingConfigID == KingConfigID && (invoice.InvoiceType == InvoiceType || invoice.InvoiceType == "UBL" || invoice.InvoiceType == "ZENNEDEX" || invoice.InvoiceType == "UBLSALES") && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geexporteerd && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.TijdelijkeFactuur && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geannuleerd
                              orderby invoice.ID
                              select new InvoiceDAL()
                              {
                                  // The object initializer runs the property setters, so null date
                                  // columns arrive as MinValue text. ExportUserID and EditedFields
                                  // are not read here and stay null on these objects, while
                                  // UpdateInvoice writes ExportUserID back to the row from
                                  // whatever object it receives.
                                  ID = invoice.ID,
                                  CreditorNumber = invoice.CreditorNumber,
                                  CustomerName = invoice.CustomerName,
                                  ExternalCustomerID = invoice.ExternalCustomerID,
                                  ExternalInvoiceID = invoice.ExternalInvoiceID,
                                  FactuurStatus = (Enums.Enums.InvoiceStatus?)invoice.FactuurStatus,
                                  InvoiceBookingDate = invoice.InvoiceBookingDate,
                                  InvoiceCostBookingDate = invoice.InvoiceCostBookingDate,
                                  InvoiceDate = invoice.InvoiceDate,
                                  InvoiceDescription = invoice.InvoiceDescription,
                                  InvoiceDueDate = invoice.InvoiceDueDate,
                                  InvoiceTotal = ConvertDecimalField(invoice.Total, invoice.InvoiceTotal),
                                  InvoiceVATTarriff = ConvertDecimalField(invoice.VATTarriff, invoice.InvoiceVATTarriff),
                                  InvoiceVATTotal = ConvertDecimalField(invoice.VATTotal, invoice.InvoiceVATTotal),
                                  JournalRowDescription = invoice.JournalRowDescription,
                                  KingConfigID = invoice.KingConfigID,
                                  KingVATCode = invoice.KingVATCode,
                                  LedgerNumber = invoice.LedgerNumber,
                                  PaymentDescription = invoice.PaymentDescription,
                                  PDFLocation = invoice.PDFLocation,
                                  SkipInvoice = invoice.SkipInvoice,
                                  UseMiscCreditor = invoice.UseMiscCreditor,
                                  VATNumber = invoice.VATNumber,
                                  ImportUserID = invoice.ImportUserID,
                                  EditUserID = invoice.EditUserID,
                                  ApproveUserID = invoice.ApproveUserID,
                                  isUsed = invoice.isUsed,
                                  isUsedByID = invoice.isUsedByID,
                                  isApproved = invoice.isApproved,
                                  CustomXMLLocation = invoice.CustomXMLLocation,
                                  InvoiceType = invoice.InvoiceType,
                                  DAIngelezen = invoice.DAIngelezen,
                                  DAExternID = invoice.DAExternID,
                                  FAIngelezen = invoice.FAIngelezen,
                                  KingPDFLocation = invoice.KingPDFLocation,
                                  BlockInKing = invoice.BlockInKing,
                                  BlockInKingComments = invoice.BlockInKingComments,
                                  MatchNumberType = Convert.ToInt32(invoice.MatchNumberType),
                                  isReadyForExport = invoice.isReadyForExport,
                                  ItemNumber = invoice.ItemNumber,
                                  JournalrowReferenceNumber = invoice.JournalrowReferenceNumber,
                                  CurrencyCode = invoice.CurrencyCode,
                                  NotSureAboutVATCode = invoice.NotSureAboutVATCode,
                                  TemporaryPDFLocation = invoice.TemporaryPDFLocation,
                                  ProcessorQuestion = invoice.ProcessorQuestion,
                                  UBLLocation = invoice.UBLLocation,
                                  ExcelLocation = invoice.ExcelLocation,
                                  DirectDebitInvoice = invoice.DirectDebitInvoice,
                                  WarehouseCreditorNumber = invoice.WarehouseCreditorNumber,
                                  CustomPaymentConditionType = invoice.CustomPaymentConditionType.GetValueOrDefault(0)
                              }).ToList();
                }
                catch (Exception ex)
                {
                    // Rethrows the original exception with its stack trace intact; the catch adds
                    // no handling of its own.
                    throw;
                }
            }

            // Sorted by ID and empty when no row passes the filter.
            return result;
        }

        /// <summary>
        /// Prefers the decimal column and only parses the older string column through
        /// CleanUp.ConvertToCurrency when the decimal is null. Example: Total 10.00 with a string
        /// of 12,50 gives 10.00; Total null with 12,50 gives whatever ConvertToCurrency makes of
        /// that text; Total null with a null or blank string gives null. It is called from the
        /// final select, where LINQ to SQL runs it in memory on each fetched row.
        /// </summary>
        private static decimal? ConvertDecimalField(decimal? NewField, string OldField)
        {
            if (NewField == null)
            {
                // Whitespace-only text counts as absent, so only a non-blank string reaches the
                // parser; what happens on unparsable text is up to ConvertToCurrency.
                if (!string.IsNullOrWhiteSpace(OldField))
                {
                    return CleanUp.ConvertToCurrency(OldField);
                }
            }
            return NewField;
        }

        /// <summary>
        /// Gets generic data for an invoice based on its unique ID.
        /// </summary>
        /// <param name="InvoiceID">Invoice ID</param>
        /// <returns>List of invoices</returns>
        public static List<InvoiceDAL> GetInvoiceByID(long InvoiceID)
        {
            // Empty when the ID is unknown. There is no status or type filter, so exported,
            // cancelled or temporary invoices are returned as well.
            var result = new List<InvoiceDAL>();

            using (var db = DatabaseDAL.Context)
            {
                try
                {
                    result = (from invoice in db.GetTable<BatchScannedInvoice>()
                              where invoice.ID == InvoiceID
                              select new InvoiceDAL()
                              {
                                  // Same mapping as GetInvoicesByKingConfigID plus EditedFields;
                                  // ExportUserID is again left null and the result has no
                                  // ordering.
                                  ID = invoice.ID,
                                  CreditorNumber = invoice.CreditorNumber,
                                  CustomerName = invoice.CustomerName,
                                  ExternalCustomerID = invoice.ExternalCustomerID,
                                  ExternalInvoiceID = invoice.ExternalInvoiceID,
                                  FactuurStatus = (Enums.Enums.InvoiceStatus?)invoice.FactuurStatus,
                                  InvoiceBookingDate = invoice.InvoiceBookingDate,
                                  InvoiceCostBookingDate = invoice.InvoiceCostBookingDate,
                                  InvoiceDate = invoice.InvoiceDate,
                                  InvoiceDescription = invoice.InvoiceDescription,
                                  InvoiceDueDate = invoice.InvoiceDueDate,
                                  InvoiceTotal = ConvertDecimalField(invoice.Total, invoice.InvoiceTotal),
                                  InvoiceVATTarriff = ConvertDecimalField(invoice.VATTarriff, invoice.InvoiceVATTarriff),
                                  InvoiceVATTotal = ConvertDecimalField(invoice.VATTotal, invoice.InvoiceVATTotal),
                                  JournalRowDescription = invoice.JournalRowDescription,
                                  KingConfigID = invoice.KingConfigID,
                                  KingVATCode = invoice.KingVATCode,
                                  LedgerNumber = invoice.LedgerNumber,
                                  PaymentDescription = invoice.PaymentDescription,
                                  PDFLocation = invoice.PDFLocation,
                                  SkipInvoice = invoice.SkipInvoice,
                                  UseMiscCreditor = invoice.UseMiscCreditor,
                                  VATNumber = invoice.VATNumber,
                                  ImportUserID = invoice.ImportUserID,
                                  EditUserID = invoice.EditUserID,
                                  ApproveUserID = invoice.ApproveUserID,
                                  isUsed = invoice.isUsed,
                                  isUsedByID = invoice.isUsedByID,
                                  isApproved = invoice.isApproved,
                                  CustomXMLLocation = invoice.CustomXMLLocation,
                                  InvoiceType = invoice.InvoiceType,
                                  DAIngelezen = invoice.DAIngelezen,
                                  DAExternID = invoice.DAExternID,
                                  FAIngelezen = invoice.FAIngelezen,
                                  KingPDFLocation = invoice.KingPDFLocation,
                                  BlockInKing = invoice.BlockInKing,
                                  BlockInKingComments = invoice.BlockInKingComments,
                                  MatchNumberType = Convert.ToInt32(invoice.MatchNumberType),
                                  isReadyForExport = invoice.isReadyForExport,
                                  ItemNumber = invoice.ItemNumber,
                                  JournalrowReferenceNumber = invoice.JournalrowReferenceNumber,
                                  CurrencyCode = invoice.CurrencyCode,
                                  NotSureAboutVATCode = invoice.NotSureAboutVATCode,
                                  TemporaryPDFLocation = invoice.TemporaryPDFLocation,
                                  ProcessorQuestion = invoice.ProcessorQuestion,
                                  UBLLocation = invoice.UBLLocation,
                                  ExcelLocation = invoice.ExcelLocation,
                                  DirectDebitInvoice = invoice.DirectDebitInvoice,
                                  WarehouseCreditorNumber = invoice.WarehouseCreditorNumber,
                                  EditedFields = invoice.EditedFields,
                                  CustomPaymentConditionType = invoice.CustomPaymentConditionType.GetValueOrDefault(0)
                              }).ToList();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

            return result;
        }

        /// <summary>
        /// Get the status of a single invoiceID
        /// </summary>
        public static int GetInvoiceStatusByID(long InvoiceID)
        {
            // The query result replaces this value, and a null from it is turned into 0 on return.
            int? factuurStatus = 0;

            using (var db = DatabaseDAL.Context)
            {
                try
                {
                    // SingleOrDefault gives null when no row has this ID and throws when more than
                    // one does.
                    factuurStatus = (from i in db.GetTable<BatchScannedInvoice>() where i.ID == InvoiceID select i.FactuurStatus).SingleOrDefault();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            // Convert.ToInt32 turns null into 0, so a missing invoice and a row with a null status
            // both return 0.
            return Convert.ToInt32(factuurStatus);
        }

        /// <summary>
        /// Generic function to get count of the invoice per type and kingconfigid
        /// </summary>
        public static List<ToProcessCountDAL> GetInvoiceCountGroupedByTypeAndKingConfigID(long ImportUserID, bool CustomDevActive)
        {
            var result = new List<ToProcessCountDAL>();
            using (var db = DatabaseDAL.Context)
            {
                // A positive ImportUserID limits the result to configurations the user has a
                // UserAccess row for and may narrow the counts to that user's own imports; zero or
                // a negative value counts every configuration.
                if (ImportUserID > 0)
                {
                    // Uses the same four excluded statuses as GetInvoicesByKingConfigID. The
                    // remaining invoices are grouped per KingConfigID and each group is joined to
                    // UserAccess, so every access row the user has for a configuration yields its
                    // own entry.
                    result = (from invoice in db.GetTable<BatchScannedInvoice>().Where(invoice => invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geexporteerd && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.TijdelijkeFactuur && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geannuleerd)
                              group invoice by invoice.KingConfigID
                                  into Group
                                  join user in db.GetTable<UserAccess>()
                                  on Group.Key equals user.KingConfigID
                                  where user.UserID == ImportUserID
                                  select new ToProcessCountDAL()
                                  {
                                      // With OwnInvoicesOnly set, only invoices whose ImportUserID
                                      // is this user are counted; otherwise every invoice of the
                                      // type in the group counts. Example: configuration 5 holds
                                      // three CRED invoices and one of them was imported by user
                                      // 9, so user 9 gets Invoices = 1 with OwnInvoicesOnly and 3
                                      // without it.
                                      Invoices = Convert.ToBoolean(user.OwnInvoicesOnly) == true ? Group.Count(x => x.InvoiceType == "CRED" && x.ImportUserID == ImportUserID) : (from inv in Group where inv.InvoiceType == "CRED" select inv.ID).Count(),
                                      Salesinvoices = Convert.ToBoolean(user.OwnInvoicesOnly) == true ? Group.Count(x => x.InvoiceType == "DEB" && x.ImportUserID == ImportUserID) : (from inv in Group where inv.InvoiceType == "DEB" select inv.ID).Count(),
                                      UBLInvoices = Convert.ToBoolean(user.OwnInvoicesOnly) == true ? Group.Count(x => x.InvoiceType == "UBL" && x.ImportUserID == ImportUserID) : (from inv in Group where inv.InvoiceType == "UBL" select inv.ID).Count(),
                                      UBLSalesInvoices = Convert.ToBoolean(user.OwnInvoicesOnly) == true ? Group.Count(x => x.InvoiceType == "UBLSALES" && x.ImportUserID == ImportUserID) : (from inv in Group where inv.InvoiceType == "UBLSALES" select inv.ID).Count(),
                                      ZENNEDEXInvoices = Convert.ToBoolean(user.OwnInvoicesOnly) == true ? Group.Count(x => x.InvoiceType == "ZENNEDEX" && x.ImportUserID == ImportUserID) : (from inv in Group where inv.InvoiceType == "ZENNEDEX" select inv.ID).Count(),
                                      KingConfigID = Convert.ToInt64(Group.Key),
                                  }).ToList();
                }
                else
                {
                    result = (from invoice in db.GetTable<BatchScannedInvoice>().Where(invoice => invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geexporteerd && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.TijdelijkeFactuur && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geannuleerd)
                              group invoice by invoice.KingConfigID
                                  into Group
                              select new ToProcessCountDAL()
                              {
                                  // A configuration appears only if it has at least one invoice
                                  // outside the excluded statuses, and types other than CRED, DEB,
                                  // UBL, UBLSALES and ZENNEDEX are not counted in any field.
                                  Invoices = Group.Count(x => x.InvoiceType == "CRED"),
                                  Salesinvoices = Group.Count(x => x.InvoiceType == "DEB"),
                                  UBLInvoices = Group.Count(x => x.InvoiceType == "UBL"),
                                  UBLSalesInvoices = Group.Count(x => x.InvoiceType == "UBLSALES"),
                                  ZENNEDEXInvoices = Group.Count(x => x.InvoiceType == "ZENNEDEX"),
                                  KingConfigID = Convert.ToInt64(Group.Key),
                              }).ToList();
                }
            }

            return result;
        }

        /// <summary>
        /// Generic function to save an invoice in the backend
        /// </summary>
        /// <param name="invoice">InvoiceDAL object</param>
        /// <returns>unqiue ID of the insert invoice</returns>
        public static long SaveInvoice(InvoiceDAL invoice)
        {
            using (var db = DatabaseDAL.Context)
            {
                // Builds a new row from the object. Some text fields pass through Left with a
                // limit of their own (100, 200, 40, 30 or 4000), while others, such as
                // CreditorNumber and every location except PDFLocation and CustomXMLLocation, are
                // stored as given. isUsed, isUsedByID, EditedFields and EditedByApproverID are not
                // set, and a null FactuurStatus is stored as 0.
                BatchScannedInvoice batchinvoice = new BatchScannedInvoice()
                {
                    CreditorNumber = invoice.CreditorNumber,
                    CustomerName = invoice.CustomerName.Left(100),
                    ExternalCustomerID = invoice.ExternalCustomerID.Left(100),
                    ExternalInvoiceID = invoice.ExternalInvoiceID.Left(100),
                    FactuurStatus = Convert.ToInt32(invoice.FactuurStatus),
                    InvoiceBookingDate = invoice.InvoiceBookingDate,
                    InvoiceCostBookingDate = invoice.InvoiceCostBookingDate,
                    InvoiceDate = invoice.InvoiceDate,
                    InvoiceDescription = invoice.InvoiceDescription.Left(200),
                    InvoiceDueDate = invoice.InvoiceDueDate,
                    Total = invoice.InvoiceTotal,
                    VATTarriff = invoice.InvoiceVATTarriff,
                    VATTotal = invoice.InvoiceVATTotal,
                    JournalRowDescription = invoice.JournalRowDescription.Left(200),
                    KingConfigID = invoice.KingConfigID,
                    KingVATCode = invoice.KingVATCode,
                    LedgerNumber = invoice.LedgerNumber,
                    PaymentDescription = invoice.PaymentDescription.Left(200),
                    PDFLocation = invoice.PDFLocation.Left(200),
                    SkipInvoice = invoice.SkipInvoice,
                    UseMiscCreditor = invoice.UseMiscCreditor,
                    VATNumber = invoice.VATNumber.Left(40),
                    ImportUserID = invoice.ImportUserID,
                    EditUserID = invoice.EditUserID,
                    ExportUserID = invoice.ExportUserID,
                    ApproveUserID = invoice.ApproveUserID,
                    isApproved = invoice.isApproved,
                    CustomXMLLocation = invoice.CustomXMLLocation.Left(200),
                    InvoiceType = invoice.InvoiceType,
                    DAIngelezen = invoice.DAIngelezen,
                    DAExternID = invoice.DAExternID,
                    FAIngelezen = invoice.FAIngelezen,
                    KingPDFLocation = invoice.KingPDFLocation,
                    BlockInKing = invoice.BlockInKing,
                    BlockInKingComments = invoice.BlockInKingComments.Left(4000),
                    MatchNumberType = invoice.MatchNumberType,
                    isReadyForExport = invoice.isReadyForExport,
                    ItemNumber = invoice.ItemNumber.Left(30),
                    JournalrowReferenceNumber = invoice.JournalrowReferenceNumber.Left(100),
                    CurrencyCode = invoice.CurrencyCode,
                    NotSureAboutVATCode = invoice.NotSureAboutVATCode,
                    TemporaryPDFLocation = invoice.TemporaryPDFLocation,
                    ProcessorQuestion = invoice.ProcessorQuestion.Left(4000),
                    UBLLocation = invoice.UBLLocation,
                    ExcelLocation = invoice.ExcelLocation,
                    DirectDebitInvoice = invoice.DirectDebitInvoice,
                    WarehouseCreditorNumber = invoice.WarehouseCreditorNumber,
                    CustomPaymentConditionType = invoice.CustomPaymentConditionType
                };

                // There is no try block: an insert failure surfaces from SubmitChanges, and the
                // using block still disposes the context.
                db.GetTable<BatchScannedInvoice>().InsertOnSubmit(batchinvoice);
                db.SubmitChanges();

                // Read after SubmitChanges, which is when LINQ to SQL writes a database-generated
                // key back onto the inserted entity, provided the mapping marks the column that
                // way.
                return batchinvoice.ID;
            }
        }

        /// <summary>
        /// Geneirc function to save the updates to an already stored invoice
        /// </summary>
        /// <param name="invoice">InvoiceDAL object</param>
        /// <returns>true when updated</returns>
        public static bool UpdateInvoice(InvoiceDAL invoice, bool UserEdited, bool SkipSavingLedgerNumber)
        {
            using (var db = DatabaseDAL.Context)
            {
                // The row is loaded through the context so that the assignments below are tracked
                // and sent by SubmitChanges.
                var row = (from change in db.GetTable<BatchScannedInvoice>()
                           where change.ID == invoice.ID
                           select change).FirstOrDefault();
                // An unknown ID changes nothing, and the method still returns true.
                if (row != null)
                {
                    // redirect records whether any user edit should be stored as a redirect. The
                    // old and new pairs stay null unless their own condition fires, so a redirect
                    // caused only by the invoice number or the payment condition carries null
                    // customer and VAT values.
                    bool redirect = false;
                    string OldExternalCustomerID = null, NewExternalCustomerID = null, OldVAT = null, NewVAT = null;

                    row.CreditorNumber = invoice.CreditorNumber;
                    row.CustomerName = invoice.CustomerName;
                    // Each check reads the stored value before the following line overwrites it,
                    // and moving an assignment above its check would make the comparison see the
                    // new value and never fire. The single & evaluates both sides, which for these
                    // bools gives the same result as &&.
                    if (row.ExternalCustomerID != invoice.ExternalCustomerID & UserEdited == true)
                    {
                        OldExternalCustomerID = row.ExternalCustomerID;
                        NewExternalCustomerID = invoice.ExternalCustomerID;
                        redirect = true;
                    }
                    row.ExternalCustomerID = invoice.ExternalCustomerID;
                    // On a user edit, a changed invoice number or an empty stored one triggers a
                    // redirect. No old value is kept, and the new number is sent as
                    // InvoiceNumberStyle. For example, a row with an empty number that is saved
                    // again with an empty number still redirects.
                    if ((row.ExternalInvoiceID != invoice.ExternalInvoiceID & UserEdited == true) || (row.ExternalInvoiceID == "" && UserEdited == true)) redirect = true;
                    row.ExternalInvoiceID = invoice.ExternalInvoiceID;
                    // A null status on the object is written as 0.
                    row.FactuurStatus = Convert.ToInt32(invoice.FactuurStatus);
                    row.InvoiceBookingDate = invoice.InvoiceBookingDate;
                    row.InvoiceCostBookingDate = invoice.InvoiceCostBookingDate;
                    row.InvoiceDate = invoice.InvoiceDate;
                    row.InvoiceDescription = invoice.InvoiceDescription.Left(200);
                    row.InvoiceDueDate = invoice.InvoiceDueDate;
                    row.Total = invoice.InvoiceTotal;
                    row.VATTarriff = invoice.InvoiceVATTarriff;
                    row.VATTotal = invoice.InvoiceVATTotal;
                    row.JournalRowDescription = invoice.JournalRowDescription.Left(200);
                    row.KingConfigID = invoice.KingConfigID;
                    row.KingVATCode = invoice.KingVATCode;
                    // SkipSavingLedgerNumber keeps the stored ledger number; the other fields in
                    // this block are overwritten with the object's values, nulls included.
                    if (!SkipSavingLedgerNumber) row.LedgerNumber = invoice.LedgerNumber;
                    row.PaymentDescription = invoice.PaymentDescription.Left(200);
                    // Unlike SaveInvoice, this method writes CustomerName, PDFLocation and
                    // CustomXMLLocation without a Left limit.
                    row.PDFLocation = invoice.PDFLocation;
                    row.SkipInvoice = invoice.SkipInvoice;
                    row.UseMiscCreditor = invoice.UseMiscCreditor;
                    // This fires on every user edit of a Btw-matched invoice, even when the VAT
                    // number has not changed. The old value is taken before the next line replaces
                    // it.
                    if (UserEdited == true && invoice.MatchNumberType == (int)Enums.Enums.MatchNumberType.Btw)
                    {
                        OldVAT = row.VATNumber;
                        NewVAT = invoice.VATNumber;
                        redirect = true;
                    }
                    row.VATNumber = invoice.VATNumber;
                    // ExportUserID, isUsed and isUsedByID are copied from the object as they are,
                    // so any value the caller's object does not carry becomes null on the row. The
                    // readers in this class do not fill ExportUserID.
                    row.ImportUserID = invoice.ImportUserID;
                    row.EditUserID = invoice.EditUserID;
                    row.ExportUserID = invoice.ExportUserID;
                    row.ApproveUserID = invoice.ApproveUserID;
                    row.isApproved = invoice.isApproved;
                    row.CustomXMLLocation = invoice.CustomXMLLocation;
                    row.InvoiceType = invoice.InvoiceType;
                    row.isUsed = invoice.isUsed;
                    row.isUsedByID = invoice.isUsedByID;
                    row.DAIngelezen = invoice.DAIngelezen;
                    row.DAExternID = invoice.DAExternID;
                    row.FAIngelezen = invoice.FAIngelezen;
                    row.KingPDFLocation = invoice.KingPDFLocation;
                    row.BlockInKing = invoice.BlockInKing;
                    row.BlockInKingComments = invoice.BlockInKingComments.Left(4000);
                    row.MatchNumberType = invoice.MatchNumberType;
                    row.isReadyForExport = invoice.isReadyForExport;
                    row.ItemNumber = invoice.ItemNumber.Left(30);
                    row.JournalrowReferenceNumber = invoice.JournalrowReferenceNumber.Left(100);
                    row.CurrencyCode = invoice.CurrencyCode;
                    row.NotSureAboutVATCode = invoice.NotSureAboutVATCode;
                    row.TemporaryPDFLocation = invoice.TemporaryPDFLocation;
                    row.ProcessorQuestion = invoice.ProcessorQuestion.Left(4000);
                    row.UBLLocation = invoice.UBLLocation;
                    row.ExcelLocation = invoice.ExcelLocation;
                    row.DirectDebitInvoice = invoice.DirectDebitInvoice;
                    row.WarehouseCreditorNumber = invoice.WarehouseCreditorNumber;
                    // The stored value is nullable and the new one is not, so a null column
                    // compared with 0 counts as a change. A user edit that keeps the default 0
                    // over a null column therefore still redirects.
                    int? previousCustomPaymentConditionType = row.CustomPaymentConditionType;
                    int newCustomPaymentConditionType = invoice.CustomPaymentConditionType;
                    if (previousCustomPaymentConditionType != newCustomPaymentConditionType
                         && UserEdited == true
                   ) redirect = true;
                    row.CustomPaymentConditionType = invoice.CustomPaymentConditionType;

                    // RefreshMode.KeepChanges reloads the stored values into the entity but keeps
                    // the members set above. SubmitChanges then checks concurrency against the
                    // latest stored values instead of those read at the start of the method.
                    db.Refresh(RefreshMode.KeepChanges, row);
                    // The redirect is saved only after this commit, so a failed submit throws
                    // before any redirect is stored.
                    db.SubmitChanges();

                    if (redirect)
                    {
                        var redirectdata = new ScanDataRedirectDAL()
                        {
                            CreditorNumber = invoice.CreditorNumber,
                            InvoiceNumberStyle = invoice.ExternalInvoiceID,
                            NewExternalCustomerID = NewExternalCustomerID,
                            NewVAT = NewVAT,
                            OldExternalCustomerID = OldExternalCustomerID,
                            OldVAT = OldVAT,
                            CustomPaymentConditionType = invoice.CustomPaymentConditionType
                        };
                        // A null KingConfigID on the row becomes 0 here; ScanDataRedirect saves
                        // nothing when CreditorNumber is blank.
                        ScanDataRedirect(redirectdata, Convert.ToInt64(row.KingConfigID));
                    }
                }
            }

            // Returns true whenever nothing throws, including when the ID is unknown.
            return true;
        }

        /// <summary>
        /// Updates the status of an invoice
        /// </summary>
        /// <param name="InvoiceID">Invoice unique ID</param>
        /// <param name="InvoiceStatus">New Invoice Status</param>
        /// <returns>True when updated</returns>
        public static bool UpdateInvoiceStatus(long InvoiceID, int InvoiceStatus)
        {
            using (var db = DatabaseDAL.Context)
            {
                var row = (from change in db.GetTable<BatchScannedInvoice>()
                           where change.ID == InvoiceID
                           select change).FirstOrDefault();
                if (row != null)
                {
                    // Only FactuurStatus changes. The value is stored as given, without a check
                    // against the enum, and true is returned even when no row matches.
                    row.FactuurStatus = InvoiceStatus;

                    db.SubmitChanges();
                }
            }

            return true;
        }

        /// <summary>
        /// Updates fields from the Invoice Validation screen
        /// </summary>
        public static void UpdateInvoiceValidation(InvoiceDAL invoice, bool UserEdited)
        {
            using (var db = DatabaseDAL.Context)
            {
                var row = (from change in db.GetTable<BatchScannedInvoice>()
                           where change.ID == invoice.ID
                           select change).FirstOrDefault();
                // Writes only the status, location, user, flag and export fields below. Creditor,
                // customer, external IDs, amounts, dates, descriptions, VAT, ledger, currency,
                // payment condition and the in-use pair keep their stored values, and no redirect
                // is recorded.
                if (row != null)
                {
                    row.FactuurStatus = Convert.ToInt32(invoice.FactuurStatus);
                    row.PDFLocation = invoice.PDFLocation;
                    row.SkipInvoice = invoice.SkipInvoice;
                    row.ImportUserID = invoice.ImportUserID;
                    row.EditUserID = invoice.EditUserID;
                    row.ExportUserID = invoice.ExportUserID;
                    row.ApproveUserID = invoice.ApproveUserID;
                    row.isApproved = invoice.isApproved;
                    row.CustomXMLLocation = invoice.CustomXMLLocation;
                    row.InvoiceType = invoice.InvoiceType;
                    row.DAIngelezen = invoice.DAIngelezen;
                    row.DAExternID = invoice.DAExternID;
                    row.FAIngelezen = invoice.FAIngelezen;
                    row.KingPDFLocation = invoice.KingPDFLocation;
                    row.BlockInKing = invoice.BlockInKing;
                    row.BlockInKingComments = invoice.BlockInKingComments.Left(4000);
                    row.MatchNumberType = invoice.MatchNumberType;
                    row.isReadyForExport = invoice.isReadyForExport;
                    row.TemporaryPDFLocation = invoice.TemporaryPDFLocation;
                    row.ProcessorQuestion = invoice.ProcessorQuestion.Left(4000);
                    row.UBLLocation = invoice.UBLLocation;
                    row.ExcelLocation = invoice.ExcelLocation;
                    row.DirectDebitInvoice = invoice.DirectDebitInvoice;
                    row.WarehouseCreditorNumber = invoice.WarehouseCreditorNumber;

                    // Submitted without the Refresh step that UpdateInvoice uses, so any
                    // concurrency check compares against the values loaded by the lookup above.
                    db.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Setting a redirect for a certain InvoiceType to skip the first few screens
        /// </summary>
        /// <param name="ScanRedirect">Scans to redirect</param>
        /// <param name="KingConfigID">Company configuration</param>
        public static void ScanDataRedirect(ScanDataRedirectDAL ScanRedirect, long KingConfigID)
        {
            // Copies the seven fields into a new object, so SaveRedirect receives a separate
            // instance rather than the caller's own.
            var Redirect = new ScanDataRedirectDAL()
            {
                CreditorNumber = ScanRedirect.CreditorNumber,
                InvoiceNumberStyle = ScanRedirect.InvoiceNumberStyle,
                NewExternalCustomerID = ScanRedirect.NewExternalCustomerID,
                NewVAT = ScanRedirect.NewVAT,
                OldExternalCustomerID = ScanRedirect.OldExternalCustomerID,
                OldVAT = ScanRedirect.OldVAT,
                CustomPaymentConditionType = ScanRedirect.CustomPaymentConditionType,
            };
            // A null, empty or whitespace creditor number skips the save, and GetKingConfigName is
            // then not called at all.
            if (!string.IsNullOrWhiteSpace(ScanRedirect.CreditorNumber))
            {
                ScanDataRedirectDAL.SaveRedirect(Redirect, Redirect.CreditorNumber, GetKingConfigName(KingConfigID));
            }
        }

        /// <summary>
        /// Helper function to get the company configuration name
        /// </summary>
        /// <param name="KingConfigID">Identifier of the Kingconfig</param>
        /// <returns>Name of the company based on teh Associationcode, empty string if not sure</returns>
        public static string GetKingConfigName(long KingConfigID)
        {
            // The configuration comes from KingConfigDAL.GetAdminKingConfig, and only its
            // AdministratieCode is used.
            var KingConfig = KingConfigDAL.GetAdminKingConfig(KingConfigID);
            // A null, empty or whitespace code is returned as string.Empty, so callers always get
            // a non-null string; a code made only of spaces, for example, gives an empty string.
            if (!string.IsNullOrWhiteSpace(KingConfig.AdministratieCode))
            {
                return KingConfig.AdministratieCode;
            }
            return string.Empty;
        }

        /// <summary>
        /// Deletes an invoice by its unique ID
        /// </summary>
        /// <param name="invoiceid">Invoice unique ID</param>
        /// <returns>True when deleted, false when not found</returns>
        public static bool DeleteInvoiceByID(long invoiceid)
        {
            using (var db = DatabaseDAL.Context)
            {
                var row = (from change in db.GetTable<BatchScannedInvoice>()
                           where change.ID == invoiceid
                           select change).FirstOrDefault();
                // DeleteOnSubmit only marks the row. The delete reaches the database in
                // SubmitChanges, and true is returned only after that call succeeds.
                if (row != null)
                {
                    db.GetTable<BatchScannedInvoice>().DeleteOnSubmit(row);
                    db.SubmitChanges();

                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Generic function to get the invoices that are in use
        /// </summary>
        public static List<InvoiceDAL> GetInUseInvoiceIDList()
        {
            using (var db = DatabaseDAL.Context)
            {
                // Only rows with isUsed true are included, sorted by ID.
                var inUseInvoices = (from invoice in db.GetTable<BatchScannedInvoice>()
                                     where invoice.isUsed == true
                                     orderby invoice.ID
                                     select new InvoiceDAL()
                                     {
                                         // Only these three members are filled. The date
                                         // properties are never assigned, so their backing fields
                                         // stay null instead of taking the MinValue text.
                                         ID = invoice.ID,
                                         isUsed = invoice.isUsed,
                                         isUsedByID = invoice.isUsedByID
                                     }).ToList();
                return inUseInvoices;
            }
        }

        public static bool UpdateInvoiceInUseStatus(long InvoiceID, bool isUsed, long isUsedByID)
        {
            using (var db = DatabaseDAL.Context)
            {
                // An ID of 0 is skipped and still returns true. Any other ID runs the update even
                // if no row has it, in which case no rows change.
                if (InvoiceID != 0)
                {
                    // ExecuteCommand sends the {0} to {2} values as SQL parameters and runs the
                    // statement at once, without loading or tracking the row.
                    db.ExecuteCommand("UPDATE BatchScannedInvoices SET isUsed = {0}, isUsedByID = {1} WHERE ID = {2}",
                    isUsed, isUsedByID, InvoiceID);
                    // The UPDATE has already run by this point; this call only sends changes that
                    // are tracked on this context.
                    db.SubmitChanges();
                }
            }
            return true;
        }

        /// <summary>
        /// Function to mark the invoice as edited by the approver
        /// </summary>
        public static bool SetInvoiceEditByApprover(long InvoiceID, long EditedByApproverID, string EditedFields)
        {
            using (var db = DatabaseDAL.Context)
            {
                var row = (from change in db.GetTable<BatchScannedInvoice>()
                           where change.ID == InvoiceID
                           select change).FirstOrDefault();
                // Sets only the two approver-edit columns and stores EditedFields without a Left
                // limit; true is returned even when no row matches. GetInvoiceByID reads
                // EditedFields back, but no reader in this class fills EditedByApproverID.
                if (row != null)
                {
                    row.EditedByApproverID = EditedByApproverID;
                    row.EditedFields = EditedFields;

                    db.SubmitChanges();
                }
            }
            return true;
        }
    }
}
