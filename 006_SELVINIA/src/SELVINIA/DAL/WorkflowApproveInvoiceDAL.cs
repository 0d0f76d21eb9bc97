/*
 * Reads and writes invoice approval rows, and works out from those rows where each invoice stands
 * in its approval workflow. Most querying methods open their own DataContext from
 * DatabaseDAL.Context in a using block. They query the ApproveInvoice, BatchScannedInvoice,
 * Approver and related tables and map the results into WorkflowApproveInvoiceDAL or InvoiceDAL
 * objects; the class also serves as the in-memory form of one approval row. The invoice lists pass
 * each invoice's active rows (not Geannuleerd, not archived) to GetApproveInvoiceStatus for an
 * overall status string. PreviousUserApprovedInvoice passes the same kind of list to
 * ShowToApproveInvoiceToApprover, which uses RequiredMinApproversReached and
 * CalculateApprovalOrder to decide whether a given approver may act yet. A separate set of queries
 * selects rows for syncing with the portal, and SaveApproveInvoice and UpdateApproveInvoice write
 * a row back field by field.
 */
using SELVINIA.Enums;
namespace SELVINIA.DAL
{
    using SELVINIA.DAL;
    using SELVINIA.Helpers;
    using System;
    using System.Collections.Generic;
    using System.Data.Linq;
    using System.Linq;

    /// <summary>
    /// Serves both as the record for one approval row, with approver details joined in by some
    /// reads, and as the holder of the static data-access and workflow logic below. Instances hold
    /// no connection and reach the table only through SaveApproveInvoice or UpdateApproveInvoice.
    /// </summary>
    public class WorkflowApproveInvoiceDAL
    {
        /// <summary>
        /// Primary key of the ApproveInvoice row. SaveApproveInvoice and UpdateApproveInvoice look
        /// the row up by this value, so an object whose ID matches no row is inserted by the one
        /// and ignored by the other.
        /// </summary>
        public long ID { get; set; }
        /// <summary>
        /// Filled only by GetApproveInvoicesWithApprover, from the approver's configuration, and by
        /// GetOpenApprovalsByUserID, from the invoice's. Neither write method stores it.
        /// </summary>
        public long? KingConfigID { get; set; }
        public long InvoiceID { get; set; }
        public long ApproverID { get; set; }
        /// <summary>
        /// Held as the enum here and as an int column in the table. Reads cast the column and
        /// writes convert back with Convert.ToInt32, so enum values and stored numbers must stay in
        /// step.
        /// </summary>
        public Enums.Enums.ApproveInvoiceStatus ApprovalStatus { get; set; }
        /// <summary>
        /// Deadline of the row. GetApproveInvoiceStatus reads it only from the first row of a list,
        /// compares it with DateTime.Now and can report Verlopen once it has passed.
        /// </summary>
        public DateTime ApproveBeforeDate { get; set; }
        /// <summary>
        /// Written back through Left(4000). GetApproveInvoicesByInvoiceID can append forwarding
        /// text to it in memory, and saving such an object stores that text as well.
        /// </summary>
        public string Comments { get; set; }

        public DateTime AddedDate { get; set; }
        public DateTime LastUpdated { get; set; }
        /// <summary>
        /// The portal queries treat this as blank when it is null or trims to an empty string, and
        /// select or skip rows on that test.
        /// </summary>
        public string ApproveInvoiceGUID { get; set; }
        /// <summary>
        /// ApproverName, ApproverEmail and ApproverGUID are filled only by the Approver join in
        /// GetApproveInvoicesWithApprover and are never written back.
        /// </summary>
        public string ApproverName { get; set; }
        public string ApproverEmail { get; set; }
        public string ApproverGUID { get; set; }
        /// <summary>
        /// Position of this approver within its group; rows sharing a value inside one group act
        /// side by side. CalculateNiceApproveOrder overwrites it with a display sequence, and
        /// saving such an object through UpdateApproveInvoice writes that sequence to the table.
        /// </summary>
        public int ApproveOrder { get; set; }
        public bool DoNotBlockInvoice { get; set; }
        /// <summary>
        /// Divisor in CalculateApprovalOrder when ShowToApproveInvoiceToApprover sorts rows; 0 here
        /// makes the computed sort value 0.
        /// </summary>
        public int MatchingRules { get; set; }
        /// <summary>
        /// Required number of Goedgekeurd rows in the group. GetApproveInvoiceStatus treats 0 as
        /// every row of the group. RequiredMinApproversReached treats 0 as no partial threshold, so
        /// there only a fully approved group counts.
        /// </summary>
        public int MinimumApprovers { get; set; }
        /// <summary>
        /// Declared long but stored through Convert.ToInt32 in both write methods, so a value
        /// outside the int range raises OverflowException on save. CalculateNiceApproveOrder gives
        /// each row of group 0 its own number.
        /// </summary>
        public long ApproverGroup { get; set; }
        /// <summary>
        /// Order in which groups are handled. ShowToApproveInvoiceToApprover sorts by it after
        /// dividing by MatchingRules, and GetApproveInvoiceStatus checks whether it is in use by
        /// summing it over the rows.
        /// </summary>
        public int ApproverGroupOrder { get; set; }
        public long ForwardToApproverID { get; set; }
        /// <summary>
        /// A value above 0 marks a row created by forwarding from that approver;
        /// GetApproveInvoicesByInvoiceID appends that approver's name to the comment of such rows.
        /// </summary>
        public long CreatedByApproverID { get; set; }
        public string CreatedByApproverComment { get; set; }
        public string ApproverCommentForNextApprover { get; set; }
        /// <summary>
        /// Read as false when the column is null. Nearly every query counts a row as active only
        /// when it is neither archived nor Geannuleerd.
        /// </summary>
        public bool Archived { get; set; }
        public bool LockForwarding { get; set; }
        /// <summary>
        /// Selection flag for portal sync: GetUpdatedInvoiceIDsByKingConfigID takes rows where it
        /// is true, and GetNotSyncedInvoiceIDsByKingConfigID takes rows where it is false.
        /// </summary>
        public bool SyncToPortal { get; set; }
        public string TemporaryPDFLocation { get; set; }
        public DateTime? InvoicePortalAddedDate { get; set; }
        public DateTime? InvoicePortalLastUpdated { get; set; }
        /// <summary>
        /// Nullable here, yet every read in this class maps null to false. The portal queries
        /// select rows whose column equals false, and the write methods store whatever this
        /// property holds.
        /// </summary>
        public bool? SentDeletedToPortal { get; set; }
        public bool? SentFinishedToPortal { get; set; }
        /// <summary>
        /// Matched by GetApproveInvoiceByApprovalGUID. ApproveInvoiceGUID is a separate value, and
        /// it is the one the portal sync queries test for blankness.
        /// </summary>
        public string PortalApprovalGUID { get; set; }
        /// <summary>
        /// Set only by GetOpenApprovalsByUserID from PreviousUserApprovedInvoice, which then keeps
        /// only the true entries; on every other path it keeps its default of false.
        /// </summary>
        public bool hasPreviousUserApprovedInvoice { get; set; }

        /// <summary>
        /// True when any row of the invoice that is not archived (null counts as not archived) has
        /// a comment that is not blank or whitespace. Geannuleerd rows are included, because only
        /// Archived is filtered. An invoice without rows gives false.
        /// </summary>
        public static bool ContainsComments(long InvoiceID)
        {
            var queryapprovers = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                // Only the comment column is projected; the blank test then runs in memory with
                // IsNullOrWhiteSpace over the loaded values.
                queryapprovers = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                                  where approveinvoice.InvoiceID == InvoiceID
                                  && approveinvoice.Archived.GetValueOrDefault(false) != true
                                  select new WorkflowApproveInvoiceDAL
                                  {
                                      Comments = approveinvoice.Comments
                                  }).ToList();

                if (queryapprovers.Any(x => !string.IsNullOrWhiteSpace(x.Comments)))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// True when the invoice itself, or any of its SplitInvoiceTotal rows, records an
        /// EditedByApproverID other than null and 0. An unknown invoice ID gives null from
        /// FirstOrDefault, so only the split rows decide. The second query runs only when the first
        /// finds nothing.
        /// </summary>
        public static bool ApproverEdited(long InvoiceID)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {

                long? query = (from approveinvoice in m_DataContext.GetTable<SQL.BatchScannedInvoice>()
                               where approveinvoice.ID == InvoiceID
                               select approveinvoice.EditedByApproverID).FirstOrDefault();

                if (query != null && query != 0)
                    return true;

                var queries =
                    from approveinvoice in m_DataContext.GetTable<SQL.SplitInvoiceTotal>()
                    where approveinvoice.ScannedInvoiceID == InvoiceID
                    select approveinvoice;

                // Any on the IQueryable is sent to the database as an existence test, so the split
                // rows themselves are not loaded.
                if (queries.Any(x => x.EditedByApproverID != null && x.EditedByApproverID != 0))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Renumbers ApproveOrder in place into a running display sequence 1, 2, 3 and returns the
        /// same list. Only rows that are not archived, not Geannuleerd and not the admin approver's
        /// are renumbered, sorted by group, group order, stored order and approver ID; other rows
        /// keep their stored value. The counter never restarts across groups.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> CalculateNiceApproveOrder(List<WorkflowApproveInvoiceDAL> approveinvoices, long SELVINIAAdminID)
        {
            // ApproverGroupTemp and ApproveOrderTemp hold the previous row's group and its stored,
            // pre-renumbering order; ApproveOrderCounter is the last number handed out. With the
            // temp group at 0, the first row always takes the else branch and gets 1.
            long ApproverGroupTemp = 0;
            int ApproveOrderTemp = 0;
            int ApproveOrderCounter = 0;

            foreach (WorkflowApproveInvoiceDAL approvalinvoice in approveinvoices.Where(x => !x.Archived && x.ApprovalStatus != Enums.Enums.ApproveInvoiceStatus.Geannuleerd && x.ApproverID != SELVINIAAdminID).OrderBy(x => x.ApproverGroup).ThenBy(x => x.ApproverGroupOrder).ThenBy(x => x.ApproveOrder).ThenBy(x => x.ApproverID))
            {
                // A row continues the previous one only inside the same nonzero group. Example:
                // group 1 with stored orders 1, 1, 2 followed by group 2 with order 1 becomes 1,
                // 1, 2, 3. Two rows of group 0, both with order 1, become 1 and 2.
                if (approvalinvoice.ApproverGroup == ApproverGroupTemp &&
                    ApproverGroupTemp != 0)
                {
                    if (ApproveOrderTemp == approvalinvoice.ApproveOrder)
                    {
                        // The stored order is saved before the overwrite on the next line, because
                        // the comparison for the following row must see the original value, not
                        // the new number.
                        ApproveOrderTemp = approvalinvoice.ApproveOrder;
                        approvalinvoice.ApproveOrder = ApproveOrderCounter;
                    }
                    else
                    {
                        ApproveOrderTemp = approvalinvoice.ApproveOrder;
                        ApproveOrderCounter = ApproveOrderCounter + 1;
                        approvalinvoice.ApproveOrder = ApproveOrderCounter;
                    }
                }
                else
                {
                    ApproveOrderTemp = approvalinvoice.ApproveOrder;
                    ApproveOrderCounter = ApproveOrderCounter + 1;
                    approvalinvoice.ApproveOrder = ApproveOrderCounter;
                }

                ApproverGroupTemp = approvalinvoice.ApproverGroup;
            }

            // The whole input list is returned, including the rows the filter skipped, which keep
            // their stored ApproveOrder.
            return approveinvoices;
        }

        /// <summary>
        /// Returns an empty string for ID 0 without a lookup; otherwise returns the Name of the
        /// approver that WorkflowApproverDAL.GetWorkflowApproverByID gives back.
        /// </summary>
        private static string GetApproverName(long ApproverID)
        {
            if (ApproverID == 0) return "";
            WorkflowApproverDAL approver = new WorkflowApproverDAL();
            WorkflowApproverDAL currentapprover = approver.GetWorkflowApproverByID(ApproverID);
            return currentapprover.Name;
        }

        /// <summary>
        /// Rows whose ID equals the argument, mapped with every column. Nullable columns become 0
        /// or false through GetValueOrDefault, and approver name, email and GUID stay unset because
        /// no Approver join is made. An unknown ID gives an empty list.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetApproveInvoiceByApproveInvoiceID(long ApproveInvoiceID)
        {
            List<WorkflowApproveInvoiceDAL> query = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    query = m_DataContext.GetTable<SQL.ApproveInvoice>()
                             .Where(approveinvoice => approveinvoice.ID == ApproveInvoiceID)
                             .Select(x => new WorkflowApproveInvoiceDAL
                             {
                                 ID = x.ID,
                                 AddedDate = x.AddedDate,
                                 ApprovalStatus = (Enums.Enums.ApproveInvoiceStatus)x.ApprovalStatus,
                                 ApproveBeforeDate = x.ApproveBeforeDate,
                                 ApproverID = x.ApproverID,
                                 Comments = x.Comments,
                                 InvoiceID = x.InvoiceID,
                                 LastUpdated = x.LastUpdated,
                                 ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                                 PortalApprovalGUID = x.PortalApprovalGUID,
                                 ApproveOrder = x.ApproveOrder.GetValueOrDefault(),
                                 DoNotBlockInvoice = x.DoNotBlockInvoice.GetValueOrDefault(),
                                 MatchingRules = x.MatchingRules.GetValueOrDefault(),
                                 MinimumApprovers = x.MinimumApprovers.GetValueOrDefault(),
                                 InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                                 InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                                 SentDeletedToPortal = x.SentDeletedToPortal.GetValueOrDefault(false),
                                 SentFinishedToPortal = x.SentFinishedToPortal.GetValueOrDefault(false),
                                 ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                                 ApproverGroupOrder = x.ApproverGroupOrder.GetValueOrDefault(0),
                                 Archived = x.Archived.GetValueOrDefault(false),
                                 LockForwarding = x.LockForwarding.GetValueOrDefault(false),
                                 SyncToPortal = x.SyncToPortal.GetValueOrDefault(false),
                                 CreatedByApproverID = x.CreateByApproverID.GetValueOrDefault(0),
                                 CreatedByApproverComment = x.CreatedByApproverComment,
                                 ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                                 ForwardToApproverID = x.ForwardToApproverID.GetValueOrDefault(0),
                                 TemporaryPDFLocation = x.TemporaryPDFLocation

                             }).ToList();
                }
                catch { throw; }
            }

            return query;
        }

        /// <summary>
        /// Same mapping as GetApproveInvoiceByApproveInvoiceID, but selected on PortalApprovalGUID.
        /// Several rows can share that value, and all of them are returned, in no fixed order.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetApproveInvoiceByApprovalGUID(string ApprovalGUID)
        {
            List<WorkflowApproveInvoiceDAL> query = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    query = m_DataContext.GetTable<SQL.ApproveInvoice>()
                             .Where(approveinvoice => approveinvoice.PortalApprovalGUID == ApprovalGUID)
                             .Select(x => new WorkflowApproveInvoiceDAL
                             {
                                 ID = x.ID,
                                 AddedDate = x.AddedDate,
                                 ApprovalStatus = (Enums.Enums.ApproveInvoiceStatus)x.ApprovalStatus,
                                 ApproveBeforeDate = x.ApproveBeforeDate,
                                 ApproverID = x.ApproverID,
                                 Comments = x.Comments,
                                 InvoiceID = x.InvoiceID,
                                 LastUpdated = x.LastUpdated,
                                 ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                                 PortalApprovalGUID = x.PortalApprovalGUID,
                                 ApproveOrder = x.ApproveOrder.GetValueOrDefault(),
                                 DoNotBlockInvoice = x.DoNotBlockInvoice.GetValueOrDefault(),
                                 MatchingRules = x.MatchingRules.GetValueOrDefault(),
                                 MinimumApprovers = x.MinimumApprovers.GetValueOrDefault(),
                                 InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                                 InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                                 SentDeletedToPortal = x.SentDeletedToPortal.GetValueOrDefault(false),
                                 SentFinishedToPortal = x.SentFinishedToPortal.GetValueOrDefault(false),
                                 ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                                 ApproverGroupOrder = x.ApproverGroupOrder.GetValueOrDefault(0),
                                 Archived = x.Archived.GetValueOrDefault(false),
                                 LockForwarding = x.LockForwarding.GetValueOrDefault(false),
                                 SyncToPortal = x.SyncToPortal.GetValueOrDefault(false),
                                 CreatedByApproverID = x.CreateByApproverID.GetValueOrDefault(0),
                                 CreatedByApproverComment = x.CreatedByApproverComment,
                                 ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                                 ForwardToApproverID = x.ForwardToApproverID.GetValueOrDefault(0),
                                 TemporaryPDFLocation = x.TemporaryPDFLocation

                             }).ToList();
                }
                catch { throw; }
            }

            return query;
        }

        /// <summary>
        /// Returns the InvoiceID column (the invoice, not the approval row) of a row whose
        /// ApproveInvoiceGUID matches, or 0 when none does. With no ordering, any matching row may
        /// supply it, so the result is stable only when all such rows belong to one invoice.
        /// </summary>
        public static long GetApproveInvoiceIDByInvoiceGUID(string InvoiceGUID)
        {
            long query = 0;

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    query = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                             where approveinvoice.ApproveInvoiceGUID == InvoiceGUID
                             select approveinvoice.InvoiceID).FirstOrDefault();
                }
                catch { throw; }
            }

            return query;
        }

        /// <summary>
        /// Loads one invoice by ID with all columns, whatever its configuration, then fills
        /// ApprovalStatus and, if asked, ApproverEdited. Unlike GetInvoicesAllFields it joins no
        /// configuration, so KingAdministratieCode stays unset and an invoice without a
        /// configuration is still returned.
        /// </summary>
        public static List<InvoiceDAL> GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID(long InvoiceID, bool CheckForApproverEdited)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    // The inner query only filters and orders. The outer select maps the fields,
                    // and ConvertDecimalField there prefers the decimal columns over the older
                    // text columns.
                    queryapproveinvoices = (from invoice in
                                                (from invoice in m_DataContext.GetTable<SQL.BatchScannedInvoice>()
                                                 where invoice.ID == InvoiceID
                                                 orderby invoice.ID
                                                 select invoice)
                                            select new InvoiceDAL
                                            {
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
                                                MatchNumberType = Convert.ToInt32(invoice.MatchNumberType),
                                                isReadyForExport = invoice.isReadyForExport,
                                                ItemNumber = invoice.ItemNumber,
                                                JournalrowReferenceNumber = invoice.JournalrowReferenceNumber,
                                                CurrencyCode = invoice.CurrencyCode,
                                                NotSureAboutVATCode = invoice.NotSureAboutVATCode,
                                                TemporaryPDFLocation = invoice.TemporaryPDFLocation,
                                                ProcessorQuestion = invoice.ProcessorQuestion,
                                                DirectDebitInvoice = invoice.DirectDebitInvoice,
                                                WarehouseCreditorNumber = invoice.WarehouseCreditorNumber,
                                                EditedByApproverID = invoice.EditedByApproverID.GetValueOrDefault(0),
                                                EditedFields = invoice.EditedFields,
                                                CustomPaymentConditionType = invoice.CustomPaymentConditionType.GetValueOrDefault(0)
                                            }).Distinct().ToList();

                    // Each invoice gets its status from GetApprovalStatus, which runs its own
                    // query, and the edited check runs only on request. Both calls sit in empty
                    // catches, so a failure leaves ApprovalStatus or ApproverEdited at its default
                    // instead of failing the whole load.
                    System.Threading.Tasks.Parallel.ForEach(queryapproveinvoices, currentInvoice => { try { currentInvoice.ApprovalStatus = GetApprovalStatus(currentInvoice.ID); } catch (Exception) { } if (CheckForApproverEdited) { try { currentInvoice.ApproverEdited = ApproverEdited(currentInvoice.ID); } catch (Exception) { } } });
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// Returns only the ID and overall status of invoices of one configuration and type that
        /// still have a row that is not Geannuleerd, not archived and below Verwerkt, while the
        /// invoice's FactuurStatus is not Goedgekeurd.
        /// </summary>
        public static List<InvoiceDAL> GetToApproveInvoicesByKingConfigIDForTiles(int KingConfigID, string InvoiceType)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();
                    var approveinvs = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    // The join yields one result per matching approval row. The Distinct before
                    // ToList is part of the query over the selected ID, so each invoice appears
                    // once.
                    queryapproveinvoices = (from invoice in
                                                (from invoice in invoices
                                                 join approveinvoice in approveinvs
                                                 on invoice.ID equals approveinvoice.InvoiceID
                                                 where approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                                                 && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                                 where invoice.KingConfigID == KingConfigID
                                                 where invoice.InvoiceType == InvoiceType
                                                 && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                                 && approveinvoice.ApprovalStatus < (int)Enums.Enums.ApproveInvoiceStatus.Verwerkt
                                                 && ((Enums.Enums.InvoiceStatus)invoice.FactuurStatus) != Enums.Enums.InvoiceStatus.Goedgekeurd
                                                 orderby invoice.ID
                                                 select invoice)
                                            select new InvoiceDAL
                                            {
                                                ID = invoice.ID
                                            }).Distinct().ToList();

                    // Statuses are computed in parallel, one GetApprovalStatus query per invoice.
                    // An exception in the loop body is rethrown; Parallel.ForEach then raises an
                    // AggregateException, which the outer catch passes on.
                    System.Threading.Tasks.Parallel.ForEach(queryapproveinvoices, currentInvoice =>
                       {
                           try
                           {
                               currentInvoice.ApprovalStatus = GetApprovalStatus(currentInvoice.ID);
                           }
                           catch (Exception)
                           {
                               throw;
                           }
                       });
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// One entry per invoice of the configuration that is waiting to be sent to the portal for
        /// the first time. The Distinct over the mapped fields removes the repeats the join
        /// creates, one per qualifying approval row.
        /// </summary>
        public static List<InvoiceDAL> GetNotSyncedInvoiceIDsByKingConfigID(long KingConfigID, long SELVINIAAdminID)
        {
            var queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approvals = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();

                    // Invoices for this config in approval (FactuurStatus 4, Geexporteerd, as the
                    // export leaves them) that are not on the portal yet: none of their approvals
                    // holds the portal's invoice GUID (ProcessSyncResult stores it on the rows it
                    // sent; a forwarded row gets none, so one row without it is no sign). Only CRED
                    // and UBL invoice types are included. The admin approver's rows, status 99 rows
                    // and rows with SyncToPortal true do not qualify. A null SyncToPortal does not
                    // equal false in SQL, so such rows are not picked up.
                    queryapproveinvoices = (from x in
                                                (from approvers in approvals
                                                 join invoice in invoices
                                                 on approvers.InvoiceID equals invoice.ID
                                                 where invoice.KingConfigID == KingConfigID
                                                 && !approvals.Any(a => a.InvoiceID == invoice.ID && a.ApproveInvoiceGUID != null && a.ApproveInvoiceGUID.Trim() != string.Empty)
                                                 && invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.Geexporteerd
                                                 && approvers.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                                                 && approvers.ApproverID != SELVINIAAdminID
                                                 && approvers.SyncToPortal == false
                                     && (invoice.InvoiceType == "CRED" || invoice.InvoiceType == "UBL")
                                 orderby invoice.ID
                                                 select invoice)
                                            select new InvoiceDAL
                                            {
                                                // Only a subset of the invoice fields is mapped; the
                                                // rest, including FactuurStatus and KingConfigID,
                                                // stay at their defaults.
                                                ID = x.ID,
                                                CreditorNumber = x.CreditorNumber,
                                                CustomerName = x.CustomerName,
                                                CurrencyCode = x.CurrencyCode,
                                                DAIngelezen = x.DAIngelezen,
                                                ExternalCustomerID = x.ExternalCustomerID,
                                                ExternalInvoiceID = x.ExternalInvoiceID,
                                                FAIngelezen = x.FAIngelezen,
                                                InvoiceBookingDate = x.InvoiceBookingDate,
                                                InvoiceCostBookingDate = x.InvoiceCostBookingDate,
                                                InvoiceDate = x.InvoiceDate,
                                                InvoiceDueDate = x.InvoiceDueDate,
                                                InvoiceDescription = x.InvoiceDescription,
                                                InvoiceTotal = ConvertDecimalField(x.Total, x.InvoiceTotal),
                                                InvoiceVATTarriff = ConvertDecimalField(x.VATTarriff, x.InvoiceVATTarriff),
                                                InvoiceVATTotal = ConvertDecimalField(x.VATTotal, x.InvoiceVATTotal),
                                                JournalRowDescription = x.JournalRowDescription,
                                                KingVATCode = x.KingVATCode,
                                                LedgerNumber = x.LedgerNumber,
                                                PaymentDescription = x.PaymentDescription,
                                                PDFLocation = x.PDFLocation,
                                                KingPDFLocation = x.KingPDFLocation,
                                                ProcessorQuestion = x.ProcessorQuestion,
                                                DirectDebitInvoice = x.DirectDebitInvoice
                                            }).Distinct().ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// Returns GUID and invoice pairs for approvals already flagged SyncToPortal, of invoices
        /// in approval (FactuurStatus 4, Geexporteerd). Distinct removes repeats caused by the join.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetUpdatedInvoiceIDsByKingConfigID(int KingConfigID)
        {
            var queryapproveinvoices = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approvals = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();

                    queryapproveinvoices = (from x in
                                                (from approvers in approvals
                                                 join invoice in invoices
                                                 on approvers.InvoiceID equals invoice.ID
                                                 where invoice.KingConfigID == KingConfigID
                                                 && approvers.SyncToPortal == true
                                                 && invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.Geexporteerd
                                                 orderby invoice.ID
                                                 select approvers)
                                            select new WorkflowApproveInvoiceDAL
                                            {
                                                // Only these two properties are set; all others keep
                                                // their defaults, ID included. An update by ID with
                                                // one of these objects would therefore find no row.
                                                ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                                                InvoiceID = x.InvoiceID

                                            }).Distinct().ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// Rows of one configuration already known to the portal (ApproveInvoiceGUID not blank)
        /// whose invoice has reached GedeblokkeerdInKing but which have not been reported finished.
        /// A null SentFinishedToPortal does not equal false in SQL, so such rows are skipped. Every
        /// column is mapped, so a row read here can be passed whole to UpdateApproveInvoice without
        /// blanking fields.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetNotFinishedConfirmedForPortalByKingConfigID(int KingConfigID)
        {
            var queryapprovers = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approvals = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();

                    queryapprovers = (from x in
                                          (from approveinvoice in approvals
                                           join invoice in invoices
                                           on approveinvoice.InvoiceID equals invoice.ID
                                           where invoice.KingConfigID == KingConfigID
                                           && (approveinvoice.ApproveInvoiceGUID != null
                                           && approveinvoice.ApproveInvoiceGUID.Trim() != string.Empty)
                                           && invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing
                                           && approveinvoice.SentFinishedToPortal == false
                                           && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                           orderby approveinvoice.ID
                                           select approveinvoice)
                                      select new WorkflowApproveInvoiceDAL
                                      {
                                          ID = x.ID,
                                          AddedDate = x.AddedDate,
                                          ApprovalStatus = (Enums.Enums.ApproveInvoiceStatus)x.ApprovalStatus,
                                          ApproveBeforeDate = x.ApproveBeforeDate,
                                          ApproverID = x.ApproverID,
                                          Comments = x.Comments,
                                          InvoiceID = x.InvoiceID,
                                          LastUpdated = x.LastUpdated,
                                          ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                                          PortalApprovalGUID = x.PortalApprovalGUID,
                                          ApproveOrder = x.ApproveOrder.GetValueOrDefault(0),
                                          DoNotBlockInvoice = x.DoNotBlockInvoice.GetValueOrDefault(false),
                                          MatchingRules = x.MatchingRules.GetValueOrDefault(0),
                                          MinimumApprovers = x.MinimumApprovers.GetValueOrDefault(0),
                                          InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                                          InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                                          SentDeletedToPortal = x.SentDeletedToPortal.GetValueOrDefault(false),
                                          SentFinishedToPortal = x.SentFinishedToPortal.GetValueOrDefault(false),
                                          ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                                          ApproverGroupOrder = x.ApproverGroupOrder.GetValueOrDefault(0),
                                          Archived = x.Archived.GetValueOrDefault(false),
                                          LockForwarding = x.LockForwarding.GetValueOrDefault(false),
                                          SyncToPortal = x.SyncToPortal.GetValueOrDefault(false),
                                          CreatedByApproverID = x.CreateByApproverID.GetValueOrDefault(0),
                                          CreatedByApproverComment = x.CreatedByApproverComment,
                                          ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                                          ForwardToApproverID = x.ForwardToApproverID.GetValueOrDefault(0),
                                          TemporaryPDFLocation = x.TemporaryPDFLocation
                                      }).Distinct().ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapprovers;
        }

        /// <summary>
        /// Rows known to the portal that still have to be reported as deleted. A row qualifies if
        /// it is itself Geannuleerd on an invoice still Geexporteerd, or if the whole invoice is
        /// Geannuleerd, in which case rows of any status qualify. Archived rows, rows already
        /// flagged SentDeletedToPortal and rows whose flag is null are left out.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetNotDeletedConfirmedForPortalByKingConfigID(int KingConfigID)
        {
            var queryapprovers = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approvals = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();

                    queryapprovers = (from x in
                                          (from approveinvoice in approvals
                                           join invoice in invoices
                                           on approveinvoice.InvoiceID equals invoice.ID
                                           where invoice.KingConfigID == KingConfigID
                                           && (approveinvoice.ApproveInvoiceGUID != null
                                           && approveinvoice.ApproveInvoiceGUID.Trim() != string.Empty)
                                           && ((invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.Geexporteerd && approveinvoice.ApprovalStatus == (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd)
                                           || invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.Geannuleerd)
                                           && approveinvoice.SentDeletedToPortal == false
                                           && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                           orderby approveinvoice.ID
                                           select approveinvoice)
                                      select new WorkflowApproveInvoiceDAL
                                      {
                                          ID = x.ID,
                                          AddedDate = x.AddedDate,
                                          ApprovalStatus = (Enums.Enums.ApproveInvoiceStatus)x.ApprovalStatus,
                                          ApproveBeforeDate = x.ApproveBeforeDate,
                                          ApproverID = x.ApproverID,
                                          Comments = x.Comments,
                                          InvoiceID = x.InvoiceID,
                                          LastUpdated = x.LastUpdated,
                                          ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                                          PortalApprovalGUID = x.PortalApprovalGUID,
                                          ApproveOrder = x.ApproveOrder.GetValueOrDefault(0),
                                          DoNotBlockInvoice = x.DoNotBlockInvoice.GetValueOrDefault(false),
                                          MatchingRules = x.MatchingRules.GetValueOrDefault(0),
                                          MinimumApprovers = x.MinimumApprovers.GetValueOrDefault(0),
                                          InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                                          InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                                          SentDeletedToPortal = x.SentDeletedToPortal.GetValueOrDefault(false),
                                          SentFinishedToPortal = x.SentFinishedToPortal.GetValueOrDefault(false),
                                          ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                                          ApproverGroupOrder = x.ApproverGroupOrder.GetValueOrDefault(0),
                                          Archived = x.Archived.GetValueOrDefault(false),
                                          LockForwarding = x.LockForwarding.GetValueOrDefault(false),
                                          SyncToPortal = x.SyncToPortal.GetValueOrDefault(false),
                                          CreatedByApproverID = x.CreateByApproverID.GetValueOrDefault(0),
                                          CreatedByApproverComment = x.CreatedByApproverComment,
                                          ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                                          ForwardToApproverID = x.ForwardToApproverID.GetValueOrDefault(0),
                                          TemporaryPDFLocation = x.TemporaryPDFLocation

                                      }).Distinct().ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapprovers;
        }

        /// <summary>
        /// Rows of every configuration whose invoice is GedeblokkeerdInKing and that carry a portal
        /// update time, with only ID, LastUpdated and InvoicePortalLastUpdated filled. Archived and
        /// Geannuleerd rows are included. These objects fit UpdateApproveInvoiceLastUpdated, which
        /// writes back only LastUpdated.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetToCorrectLastUpdateTimeProcessedApprovals()
        {
            var queryapprovers = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approvals = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    var invoices = m_DataContext.GetTable<SQL.BatchScannedInvoice>();

                    queryapprovers = (from x in
                                          (from approveinvoice in approvals
                                           join invoice in invoices
                                           on approveinvoice.InvoiceID equals invoice.ID
                                           where invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing
                                           && approveinvoice.InvoicePortalLastUpdated != null
                                           orderby approveinvoice.ID
                                           select approveinvoice)
                                      select new WorkflowApproveInvoiceDAL
                                      {
                                          ID = x.ID,
                                          LastUpdated = x.LastUpdated,
                                          InvoicePortalLastUpdated = x.InvoicePortalLastUpdated
                                      }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapprovers;
        }

        /// <summary>
        /// Writes only LastUpdated to the row with the object's ID; an unknown ID changes nothing.
        /// For that reason, objects holding just ID and LastUpdated can be passed without clearing
        /// the other columns.
        /// </summary>
        public static void UpdateApproveInvoiceLastUpdated(WorkflowApproveInvoiceDAL approveinvoice)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                var query = (from Change in m_DataContext.GetTable<SQL.ApproveInvoice>()
                             where Change.ID == approveinvoice.ID
                             select Change).FirstOrDefault();

                if (query != null)
                {
                    query.LastUpdated = approveinvoice.LastUpdated;
                    m_DataContext.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Overall status text of one invoice. Loads its active rows (not Geannuleerd, archived
        /// false or null) in no fixed order and hands them to GetApproveInvoiceStatus. Order
        /// matters there, because the deadline is read from the first row.
        /// </summary>
        public static string GetApprovalStatus(long InvoiceID)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                var approvelist = m_DataContext.GetTable<SQL.ApproveInvoice>().Where(approveinvoice => approveinvoice.InvoiceID == InvoiceID
                    && approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                    && (approveinvoice.Archived == false || approveinvoice.Archived == null)).ToList();

                return GetApproveInvoiceStatus(approvelist);
            }
        }

        /// <summary>
        /// Turns an invoice's rows into one status string. No rows gives Wachten. One distinct
        /// status gives that status's name, or Verlopen under the deadline test below. Several
        /// statuses give Geblokkeerd if any row is blocked, and otherwise go through the group
        /// checks when a row is Wachten. The waiting-for-more text has its underscores replaced by
        /// spaces.
        /// </summary>
        public static string GetApproveInvoiceStatus(List<SQL.ApproveInvoice> approvelist)
        {
            if (approvelist.Count > 0)
            {
                // Geannuleerd is dropped again here, so lists that still contain cancelled rows
                // give the same result. If every row is Geannuleerd the set is empty, and the
                // single-status branch below handles it, ending in Verlopen or in the text for
                // value 0.
                IEnumerable<int> ApprovalStatuses = approvelist.Where(approveinvoice => approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd).Select(approveinvoice => approveinvoice.ApprovalStatus).Distinct();
                if (ApprovalStatuses.Count() > 1)
                {
                    if (ApprovalStatuses.Contains(Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Geblokkeerd)))
                    {
                        return Enums.Enums.ApproveInvoiceStatus.Geblokkeerd.ToString();
                    }
                    else if (ApprovalStatuses.Contains(Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Wachten)))
                    {
                        // The group-by-minimum check runs when groups are not in use: either the
                        // ApproverGroup values sum to 0 or less, or no row has a group order. Sum
                        // over nullable ints skips nulls, so a column that is all null sums to 0.
                        if (approvelist.Sum(x => x.ApproverGroup) <= 0 || approvelist.Sum(x => x.ApproverGroupOrder) == 0)
                        {
                            // The group key is a new ApproveInvoice object holding a group and its
                            // minimum. The projection then produces one ApproveInvoice per key,
                            // sorted by group. Changes made to these copies in the loop never
                            // reach approvelist.
                            var groups = approvelist.Where(approveinvoice => approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd).
                                    GroupBy(approveinvoice => new SQL.ApproveInvoice
                                    {
                                        ApproverGroup = approveinvoice.ApproverGroup,
                                        MinimumApprovers = approveinvoice.MinimumApprovers
                                    }).OrderBy(g => g.Key.ApproverGroup).Select(g => new SQL.ApproveInvoice
                                    {
                                        ApproverGroup = g.Key.ApproverGroup,
                                        MinimumApprovers = g.Key.MinimumApprovers
                                    }).ToList();

                            bool isreachedbutblocked = false;
                            foreach (var groupinvoice in groups)
                            {
                                // A stored minimum of 0 is replaced by the number of rows in the
                                // group, meaning all of them must approve. Example: group 3 holds
                                // one Goedgekeurd and one Wachten row with minimum 0. The minimum
                                // becomes 2 and only 1 is approved, so the waiting text is
                                // returned at once. With minimum 1 the group would count as
                                // reached.
                                if (groupinvoice.MinimumApprovers == 0)
                                    groupinvoice.MinimumApprovers = approvelist.Count(x => x.ApproverGroup == groupinvoice.ApproverGroup);

                                if (groupinvoice.MinimumApprovers != 0 &&
                                   groupinvoice.MinimumApprovers <= approvelist.Where(x => x.ApproverGroup == groupinvoice.ApproverGroup).Count(x => x.ApprovalStatus == Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Goedgekeurd)))
                                {
                                    isreachedbutblocked = true;
                                }
                                else return Enums.Enums.ApproveInvoiceStatus.Wachten_op_meerdere_goedkeuringen.ToString().Replace("_", " ");
                            }

                            // isreachedbutblocked is true only if the loop met at least one group
                            // and returned for none, which means every group reached its minimum.
                            if (isreachedbutblocked)
                            {
                                return Enums.Enums.ApproveInvoiceStatus.Goedgekeurd.ToString();
                            }
                        }
                        // When group orders are in use, RequiredMinApproversReached is asked about
                        // the group of the first row at each distinct ApproverGroupOrder, taken in
                        // ascending order.
                        var grouporderhasreached = false;
                        if (approvelist.Sum(x => x.ApproverGroupOrder) != 0)
                        {
                            foreach (int? group in approvelist.Select(x => x.ApproverGroupOrder).Distinct().OrderBy(x => x))
                            {
                                var groupfirst = Convert.ToInt32(approvelist.FirstOrDefault(x => Convert.ToInt32(x.ApproverGroupOrder) == group).ApproverGroup);
                                grouporderhasreached = RequiredMinApproversReached(approvelist, groupfirst);
                            }
                        }

                        // If no group check succeeded, Verlopen needs both a passed deadline on
                        // the first row and a status sum of 0 over all rows; any other case here
                        // gives the waiting text.
                        if (grouporderhasreached)
                            return Enums.Enums.ApproveInvoiceStatus.Goedgekeurd.ToString();
                        else if (approvelist.FirstOrDefault().ApproveBeforeDate < DateTime.Now
                            && approvelist.Sum(x => x.ApprovalStatus) == 0)
                        {
                            return Enums.Enums.ApproveInvoiceStatus.Verlopen.ToString();
                        }
                        else return Enums.Enums.ApproveInvoiceStatus.Wachten_op_meerdere_goedkeuringen.ToString().Replace("_", " ");
                    }
                   
                }
                else if (!ApprovalStatuses.Contains(Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Goedgekeurd)) &&
                       !ApprovalStatuses.Contains(Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Geblokkeerd)) &&
                   approvelist.Count > 0 && approvelist.FirstOrDefault().ApproveBeforeDate < DateTime.Now)
                {
                    // Single-status case. Example: every row is Nieuw and ApproveBeforeDate was
                    // yesterday, which gives Verlopen; every row Goedgekeurd gives Goedgekeurd
                    // whatever the date. The last line returns the plain enum name, with any
                    // underscores kept.
                    return Enums.Enums.ApproveInvoiceStatus.Verlopen.ToString();
                }
                else return Convert.ToString((Enums.Enums.ApproveInvoiceStatus)ApprovalStatuses.FirstOrDefault());
            }

            // Reached for an empty list. It is also reached when several statuses occur but none
            // is Geblokkeerd or Wachten, because that branch has no return of its own.
            return Enums.Enums.ApproveInvoiceStatus.Wachten.ToString();
        }

        /// <summary>
        /// Loads the invoice's active rows (not Geannuleerd, archived false or null) and lets
        /// ShowToApproveInvoiceToApprover decide whether the given approver may act now. Its
        /// in-memory changes to ApproveOrder are never stored, because the context is disposed
        /// without SubmitChanges.
        /// </summary>
        private static bool PreviousUserApprovedInvoice(long InvoiceID, long approverid)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                var approvelist = m_DataContext.GetTable<SQL.ApproveInvoice>().Where(approveinvoice => approveinvoice.InvoiceID == InvoiceID
                    && approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                    && (approveinvoice.Archived == false || approveinvoice.Archived == null)).ToList();

                return ShowToApproveInvoiceToApprover(approvelist, approverid);
            }
        }

        /// <summary>
        /// True when every active row of the group is Goedgekeurd, which includes a group with no
        /// active rows (0 equals 0). Also true when the group's MinimumApprovers, read from its
        /// first active row, is above 0 and at least that many rows are Goedgekeurd. Example: three
        /// active rows, two approved and minimum 2 gives true; with minimum 0 it gives false.
        /// </summary>
        public static bool RequiredMinApproversReached(List<SQL.ApproveInvoice> queryApproveOrder, int approvegroupid)
        {
            if (queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).Count(x => x.ApproverGroup == approvegroupid && x.ApprovalStatus == (int)Enums.Enums.ApproveInvoiceStatus.Goedgekeurd)
                == queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).Count(x => x.ApproverGroup == approvegroupid))
            {
                return true;
            }
            else
            {
                // Reaching this branch means the group has at least one active row, since an empty
                // group already passed the equality test, so FirstOrDefault finds a row here. A
                // null MinimumApprovers converts to 0 and leads to false.
                int? minapproversreached = Convert.ToInt32(queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && ((x.Archived == null || x.Archived == false))).FirstOrDefault(x => x.ApproverGroup == approvegroupid).MinimumApprovers);
                int approvalsreached = 0;
                if (minapproversreached > 0)
                {
                    approvalsreached = Convert.ToInt32(queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && ((x.Archived == null || x.Archived == false))).FirstOrDefault(x => x.ApproverGroup == approvegroupid).MinimumApprovers);
                    if (queryApproveOrder.Count(x => x.ApproverGroup == approvegroupid && x.ApprovalStatus == (int)Enums.Enums.ApproveInvoiceStatus.Goedgekeurd) >= approvalsreached)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Decides whether approverid may handle the invoice now, judged from its rows. Stored
        /// orders of 0 first become 1, on the passed objects themselves. With several groups and
        /// several group orders, rows are walked group by group. Otherwise everyone may act when
        /// all rows share one ApproveOrder; if not, rows are walked by ApproveOrder. An empty list
        /// gives false.
        /// </summary>
        public static bool ShowToApproveInvoiceToApprover(List<SQL.ApproveInvoice> queryApproveOrder, long approverid)
        {
            foreach (SQL.ApproveInvoice invoice in queryApproveOrder.Where(x => x.ApproveOrder == 0.5 || x.ApproveOrder == 0))
            {
                invoice.ApproveOrder = 1;
            }

            // Both tests must hold: more than one ApproverGroup among active rows, and more than
            // one ApproverGroupOrder among all rows. A single group, however many approvers it
            // has, goes straight to the ApproveOrder walk below.
            if ((queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && ((x.Archived == null || x.Archived == false))).GroupBy(x => x.ApproverGroup).Select(x => x.First()).ToList().Count > 1)
                && queryApproveOrder.GroupBy(x => x.ApproverGroupOrder).Select(x => x.First()).ToList().Count > 1)
            {
                // Rows are sorted by ApproverGroupOrder divided by MatchingRules (see
                // CalculateApprovalOrder), then by group and stored order, so that rows sorted
                // ahead are checked before the approver's own row is met.
                foreach (SQL.ApproveInvoice approval in queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).OrderBy(x => (CalculateApprovalOrder(Convert.ToDecimal(x.ApproverGroupOrder), Convert.ToDecimal(x.MatchingRules)))).ThenBy(x => x.ApproverGroup).ThenBy(x => x.ApproverGroup).ThenBy(x => x.ApproveOrder))
                {
                    // For another approver's row, the asking approver's own active row is looked
                    // up. If that row shares group and order with the current one, both act side
                    // by side and the answer is yes. A lower-numbered group that has not reached
                    // its minimum blocks the approver.
                    if (approval.ApproverID != approverid)
                    {
                        //wie is de aanvrager?
                        var currentapproval = queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).FirstOrDefault(x => x.ApproverID == approverid);
                        if (approval.ApproverGroup == currentapproval.ApproverGroup
                            && approval.ApproveOrder == currentapproval.ApproveOrder)
                        {
                            return true;
                        }
                        else if (approval.ApproverGroup < currentapproval.ApproverGroup)
                        {
                            if (!RequiredMinApproversReached(queryApproveOrder, Convert.ToInt32(approval.ApproverGroup)))
                            {
                                return false;
                            }
                        }

                        // This check also blocks when the first row by order of the current row's
                        // group is not yet Goedgekeurd. Example: the asker sits in group 2, and a
                        // group 1 row is met first. Group 1 has reached its minimum, but its first
                        // row is still Nieuw, so the answer is false.
                        if (queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).Where(x => x.ApproverGroup == approval.ApproverGroup).OrderBy(x => x.ApproveOrder).FirstOrDefault().ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Goedgekeurd)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        // Meeting the approver's own row means every row sorted ahead of it passed
                        // the checks.
                        return true;
                    }
                }
            }

            // A single distinct ApproveOrder across all rows means no sequence applies, so
            // everyone may act; a one-row list also lands here.
            if (queryApproveOrder.GroupBy(x => x.ApproveOrder).Select(x => x.First()).ToList().Count == 1)
            {
                return true;
            }
            else
            {
                // Rows are walked by stored order. Example: A has order 1 and is Goedgekeurd, B
                // has order 2 and is Nieuw, C has order 3. For C, A passes, but B is another
                // approver's unapproved row, so the answer is false. For B, A passes and the order
                // 2 matches, so the answer is true.
                foreach (SQL.ApproveInvoice approval in queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).OrderBy(x => x.ApproveOrder))
                {
                    int? currentapprovalorder = approval.ApproveOrder;

                    // The asking approver's order comes from the first of its active rows; First
                    // throws when the approver has no active row in the list.
                    int? approverapprovalorder = queryApproveOrder.Where(x => x.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd && (x.Archived == null || x.Archived == false)).First(x => x.ApproverID == approverid).ApproveOrder;

                    // Any row at the approver's own order level ends the walk with true, so
                    // approvers sharing an order never wait for each other.
                    if (currentapprovalorder == approverapprovalorder)
                    {
                        return true;
                    }
                    else if (approval.ApproverID != approverid && approval.ApprovalStatus != Convert.ToInt32(Enums.Enums.ApproveInvoiceStatus.Goedgekeurd))
                    {
                        return false;
                    }
                    else if (approval.ApproverID == approverid)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Divides the first argument by MatchingRules and rounds to two decimals with
        /// decimal.Round's default banker's rounding. The result is 0 when either input is 0, which
        /// also keeps the division away from zero. Examples: 3 and 2 give 1.5, 1 and 3 give 0.33,
        /// and 1 and 8 give 0.12, since 0.125 rounds to even.
        /// </summary>
        public static decimal CalculateApprovalOrder(decimal ApproveOrder, decimal MatchingRules)
        {
            if (ApproveOrder != 0 && MatchingRules != 0)
            {
                return decimal.Round(ApproveOrder / MatchingRules, 2);
            }
            return 0;
        }

        /// <summary>
        /// Same computation as CalculateApprovalOrder under another parameter name: 0 when either
        /// input is 0, otherwise the quotient rounded to two decimals. For example, 5 and 4 give
        /// 1.25.
        /// </summary>
        public static decimal CalculateApproverGroupOrder(decimal ApproverGroupOrder, decimal MatchingRules)
        {
            if (ApproverGroupOrder != 0 && MatchingRules != 0)
            {
                return decimal.Round(ApproverGroupOrder / MatchingRules, 2);
            }
            return 0;
        }

        /// <summary>
        /// Insert or update keyed on ID. An existing row is overwritten through
        /// UpdateApproveInvoice, which opens its own context, and its ID is returned. Otherwise a
        /// new row is built from every field and inserted. The three comment fields pass through
        /// Left(4000) on both paths, and ApproverGroup is narrowed to int.
        /// </summary>
        public static long SaveApproveInvoice(WorkflowApproveInvoiceDAL newapproveinvoice)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                var query = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                             where approveinvoice.ID == newapproveinvoice.ID
                             select approveinvoice).FirstOrDefault();
                if (query != null)
                {
                    UpdateApproveInvoice(newapproveinvoice);
                    return query.ID;
                }
                else
                {
                    SQL.ApproveInvoice newapproveinvoiceslq = new SQL.ApproveInvoice
                            {
                                PortalApprovalGUID = newapproveinvoice.PortalApprovalGUID,
                                AddedDate = newapproveinvoice.AddedDate,
                                ApprovalStatus = Convert.ToInt32(newapproveinvoice.ApprovalStatus),
                                ApproveBeforeDate = newapproveinvoice.ApproveBeforeDate,
                                ApproverID = newapproveinvoice.ApproverID,
                                Comments = newapproveinvoice.Comments.Left(4000),
                                InvoiceID = newapproveinvoice.InvoiceID,
                                LastUpdated = newapproveinvoice.LastUpdated,
                                ApproveInvoiceGUID = newapproveinvoice.ApproveInvoiceGUID,
                                ApproveOrder = newapproveinvoice.ApproveOrder,
                                DoNotBlockInvoice = newapproveinvoice.DoNotBlockInvoice,
                                MatchingRules = newapproveinvoice.MatchingRules,
                                MinimumApprovers = newapproveinvoice.MinimumApprovers,
                                InvoicePortalAddedDate = newapproveinvoice.InvoicePortalAddedDate,
                                InvoicePortalLastUpdated = newapproveinvoice.InvoicePortalLastUpdated,
                                SentDeletedToPortal = newapproveinvoice.SentDeletedToPortal,
                                SentFinishedToPortal = newapproveinvoice.SentFinishedToPortal,
                                ApproverGroup = Convert.ToInt32(newapproveinvoice.ApproverGroup),
                                ApproverGroupOrder = newapproveinvoice.ApproverGroupOrder,
                                Archived = newapproveinvoice.Archived,
                                LockForwarding = newapproveinvoice.LockForwarding,
                                SyncToPortal = newapproveinvoice.SyncToPortal,
                                CreateByApproverID = newapproveinvoice.CreatedByApproverID,
                                CreatedByApproverComment = newapproveinvoice.CreatedByApproverComment.Left(4000),
                                ApproverCommentForNextApprover = newapproveinvoice.ApproverCommentForNextApprover.Left(4000),
                                ForwardToApproverID = newapproveinvoice.ForwardToApproverID,
                                TemporaryPDFLocation = newapproveinvoice.TemporaryPDFLocation

                            };
                    m_DataContext.GetTable<SQL.ApproveInvoice>().InsertOnSubmit(newapproveinvoiceslq);
                    m_DataContext.SubmitChanges();
                    // The ID is read after SubmitChanges, so a key the database generates on
                    // insert is what the caller receives.
                    return newapproveinvoiceslq.ID;
                }
            }
        }

        /// <summary>
        /// Copies every stored field of the object onto the row with the same ID and submits; an
        /// unknown ID does nothing. Join-only properties such as ApproverName or KingConfigID are
        /// not written, but everything else is. An object loaded with only a few properties set
        /// would therefore overwrite the rest of the row with defaults.
        /// </summary>
        public static void UpdateApproveInvoice(WorkflowApproveInvoiceDAL approveinvoice)
        {
            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                var query = (from Change in m_DataContext.GetTable<SQL.ApproveInvoice>()
                             where Change.ID == approveinvoice.ID
                             select Change).FirstOrDefault();

                if (query != null)
                {
                    query.PortalApprovalGUID = approveinvoice.PortalApprovalGUID;
                    query.AddedDate = approveinvoice.AddedDate;
                    query.ApprovalStatus = Convert.ToInt32(approveinvoice.ApprovalStatus);
                    query.ApproveBeforeDate = approveinvoice.ApproveBeforeDate;
                    query.ApproverID = approveinvoice.ApproverID;
                    query.Comments = approveinvoice.Comments.Left(4000);
                    query.ID = approveinvoice.ID;
                    query.InvoiceID = approveinvoice.InvoiceID;
                    query.LastUpdated = approveinvoice.LastUpdated;
                    query.ApproveInvoiceGUID = approveinvoice.ApproveInvoiceGUID;
                    query.ApproveOrder = approveinvoice.ApproveOrder;
                    query.DoNotBlockInvoice = approveinvoice.DoNotBlockInvoice;
                    query.MatchingRules = approveinvoice.MatchingRules;
                    query.MinimumApprovers = approveinvoice.MinimumApprovers;
                    query.InvoicePortalAddedDate = approveinvoice.InvoicePortalAddedDate;
                    query.InvoicePortalLastUpdated = approveinvoice.InvoicePortalLastUpdated;
                    query.SentDeletedToPortal = approveinvoice.SentDeletedToPortal;
                    query.SentFinishedToPortal = approveinvoice.SentFinishedToPortal;
                    // Convert.ToInt32 of a long throws OverflowException outside the int range, so
                    // an oversized group stops the whole update before SubmitChanges.
                    query.ApproverGroup = Convert.ToInt32(approveinvoice.ApproverGroup);
                    query.ApproverGroupOrder = approveinvoice.ApproverGroupOrder;
                    query.Archived = approveinvoice.Archived;
                    query.LockForwarding = approveinvoice.LockForwarding;
                    query.SyncToPortal = approveinvoice.SyncToPortal;
                    query.CreateByApproverID = approveinvoice.CreatedByApproverID;
                    query.CreatedByApproverComment = approveinvoice.CreatedByApproverComment.Left(4000);
                    query.ApproverCommentForNextApprover = approveinvoice.ApproverCommentForNextApprover.Left(4000);
                    query.ForwardToApproverID = approveinvoice.ForwardToApproverID;
                    query.TemporaryPDFLocation = approveinvoice.TemporaryPDFLocation;
                    m_DataContext.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Prefers the decimal column. Only when it is null is the older text column parsed through
        /// CleanUp.ConvertToCurrency, and a null, empty or whitespace text gives null. Example:
        /// NewField null with OldField blank gives null; NewField 12.50 gives 12.50 whatever
        /// OldField holds.
        /// </summary>
        private static decimal? ConvertDecimalField(decimal? NewField, string OldField)
        {
            if (!NewField.HasValue)
                return string.IsNullOrWhiteSpace(OldField) ? null : (decimal?)CleanUp.ConvertToCurrency(OldField);

            return NewField;
        }

        /// <summary>
        /// All rows of one invoice, archived and status 99 rows included, oldest first, with the
        /// approver's name, email and GUID. HideDeleteUsers leaves out rows whose approver has no
        /// user any more (deleting a user keeps its approver rows; the F2KADMIN placeholder has no
        /// user either). ShowForwardingInComment adds "Doorgestuurd door" and the forwarding
        /// approver's name to the comment of forwarded rows, the text the screens cut off again
        /// before saving. PresentNice renumbers ApproveOrder through CalculateNiceApproveOrder.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetApproveInvoicesByInvoiceID(long InvoiceID, bool PresentNice, bool ShowForwardingInComment, long SELVINIAAdminID, bool HideDeleteUsers)
        {
            List<WorkflowApproveInvoiceDAL> query = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    // When HideDeleteUsers is false the approver filter is true for every
                    // approver, so only the inner join limits the rows. A row whose ApproverID
                    // matches no Approver is never returned.
                    query = GetApproveInvoicesWithApprover(m_DataContext.GetTable<SQL.ApproveInvoice>().Where(x => x.InvoiceID == InvoiceID),
                                                           m_DataContext.GetTable<SQL.Approver>().Where(approver => !HideDeleteUsers || m_DataContext.GetTable<SQL.User>().Any(user => user.ID == approver.UserID)));
                }
                catch { throw; }
            }

            if (ShowForwardingInComment)
            {
                // GetApproverName runs a separate lookup for each forwarded row. Trim removes the
                // leading space when Comments is null or empty, since concatenating null adds
                // nothing.
                foreach (WorkflowApproveInvoiceDAL approveinvoice in query.Where(x => x.CreatedByApproverID > 0))
                {
                    approveinvoice.Comments = (approveinvoice.Comments + " Doorgestuurd door " + GetApproverName(approveinvoice.CreatedByApproverID)).Trim();
                }
            }

            // Renumbering changes the objects in query itself and returns that same list.
            return PresentNice ? CalculateNiceApproveOrder(query, SELVINIAAdminID) : query;
        }

        /// <summary>
        /// The rows of one portal invoice GUID that belong to the approver with that Azure account,
        /// oldest first, so the portal's rows for the account can be matched by position.
        /// </summary>
        public static List<WorkflowApproveInvoiceDAL> GetApproveInvoicesByApproveInvoiceGUID(string ApproveInvoiceGUID, string AzureAccountName)
        {
            List<WorkflowApproveInvoiceDAL> query = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    query = GetApproveInvoicesWithApprover(m_DataContext.GetTable<SQL.ApproveInvoice>().Where(x => x.ApproveInvoiceGUID == ApproveInvoiceGUID),
                                                           m_DataContext.GetTable<SQL.Approver>().Where(approver => approver.ApproverGUID == AzureAccountName));
                }
                catch { throw; }
            }

            return query;
        }

        /// <summary>
        /// Number of invoices of the configuration (CRED and UBL, the kinds the approval screen
        /// loads) that the user can approve now: see GetOpenApprovalsByUserID.
        /// </summary>
        public static int GetApproveInvoiceByApproverIDByKingConfigID(long UserID, long KingConfigID)
        {
            // Several open rows of the user can point at one invoice, so invoice IDs are made
            // distinct before counting.
            return GetOpenApprovalsByUserID(UserID, "CRED", "UBL").Where(x => x.KingConfigID == KingConfigID).Select(x => x.InvoiceID).Distinct().Count();
        }

        /// <summary>
        /// The same count for every configuration at once, one entry per configuration that has
        /// invoices for the user.
        /// </summary>
        public static List<ToApproveCountDAL> GetApproveInvoiceByApproverIDCountByUserID(long UserID)
        {
            // An invoice with a null KingConfigID lands under key 0 through GetValueOrDefault, so
            // it is counted as configuration 0.
            return GetOpenApprovalsByUserID(UserID, "CRED", "UBL").GroupBy(x => x.KingConfigID).Select(g => new ToApproveCountDAL
            {
                KingConfigID = g.Key.GetValueOrDefault(),
                ToApproveInvoices = g.Select(x => x.InvoiceID).Distinct().Count()
            }).ToList();
        }

        /// <summary>
        /// Invoices of one type and configuration that the user can approve now (see
        /// GetOpenApprovalsByUserID), loaded as by GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt.
        /// </summary>
        public static List<InvoiceDAL> GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(long KingConfigID, long UserID, string InvoiceType)
        {
            // Distinct keeps the first occurrence of each invoice, so results follow the ID order
            // of the user's oldest open row per invoice. Each invoice is then loaded by a separate
            // call, which checks PreviousUserApprovedInvoice once more.
            return GetOpenApprovalsByUserID(UserID, InvoiceType).Where(x => x.KingConfigID == KingConfigID).Select(x => x.InvoiceID).Distinct()
                .SelectMany(invoiceid => GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt(invoiceid, UserID, false)).ToList();
        }

        /// <summary>
        /// The invoice with all fields when the user has an active row on it (the newest one is
        /// taken) and the approvers before the user let the user act (PreviousUserApprovedInvoice);
        /// otherwise an empty list. The row's ID, status number (OriginalApprovalStatus) and
        /// deadline are set on the invoice; ApprovalStatus is the invoice's overall status.
        /// </summary>
        public static List<InvoiceDAL> GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt(long InvoiceID, long UserID, bool CheckForApproverEdited)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    // The user's newest active row on the invoice, the one with the highest ID,
                    // decides. The user is matched through the Approver table, so any approver
                    // record linked to the user counts.
                    SQL.ApproveInvoice approval = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                                                   join approver in m_DataContext.GetTable<SQL.Approver>()
                                                   on approveinvoice.ApproverID equals approver.ID
                                                   where approveinvoice.InvoiceID == InvoiceID
                                                   && approver.UserID == UserID
                                                   && approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                                                   && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                                   orderby approveinvoice.ID descending
                                                   select approveinvoice).FirstOrDefault();

                    // Both cases, no such row or an earlier approver still blocking, return the
                    // empty list without loading the invoice.
                    if (approval == null || !PreviousUserApprovedInvoice(InvoiceID, approval.ApproverID))
                        return queryapproveinvoices;

                    // The invoice is loaded through GetInvoicesAllFields, so an invoice without an
                    // existing configuration also yields an empty list here.
                    queryapproveinvoices = GetInvoicesAllFields(m_DataContext, m_DataContext.GetTable<SQL.BatchScannedInvoice>().Where(invoice => invoice.ID == InvoiceID));
                    foreach (InvoiceDAL invoice in queryapproveinvoices)
                    {
                        invoice.ApproveInvoiceID = approval.ID;
                        // Holds the row's own status as a number in text, next to ApprovalStatus,
                        // which GetInvoicesAllFields already set to the invoice's overall status.
                        invoice.OriginalApprovalStatus = Convert.ToString(approval.ApprovalStatus);
                        invoice.ApproveBeforeDate = approval.ApproveBeforeDate;
                        invoice.hasPreviousUserApprovedInvoice = true;
                        if (CheckForApproverEdited)
                            invoice.ApproverEdited = ApproverEdited(invoice.ID);
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// The workflow dashboard list of one invoice type (see ToApproveInvoices), narrowed to the
        /// invoices of one approver unless ApproverID is 0. ContainsApproverComments is always
        /// filled; ApproverEdited only with UseSelverio (enterprise licence with the Dalvotor custom
        /// development), the only case in which the screens show it.
        /// </summary>
        public static List<InvoiceDAL> GetToApproveInvoicesByKingConfigID(long KingConfigID, string InvoiceType, long ApproverID, bool UseSelverio)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    // The InvoiceType filter is added to the query that ToApproveInvoices returns,
                    // so it runs in the database together with the rest.
                    queryapproveinvoices = GetInvoicesAllFields(m_DataContext, ToApproveInvoices(m_DataContext, KingConfigID, ApproverID).Where(invoice => invoice.InvoiceType == InvoiceType));
                    foreach (InvoiceDAL invoice in queryapproveinvoices)
                    {
                        // Each invoice costs one extra query here, and up to two more when
                        // UseSelverio is set, since ApproverEdited checks the invoice and its
                        // split totals separately.
                        invoice.ContainsApproverComments = ContainsComments(invoice.ID);
                        if (UseSelverio)
                            invoice.ApproverEdited = ApproverEdited(invoice.ID);
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// All invoices of the configuration still in the workflow (see ToApproveInvoices), every
        /// type, with all fields and their approval status. The approver-edited check adds queries,
        /// so it runs only on request.
        /// </summary>
        public static List<InvoiceDAL> GetToApproveInvoicesByKingConfigIDAllFields(long KingConfigID, bool CheckForApproverEdited)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    // ApproverID 0 switches off the approver filter in ToApproveInvoices, so rows
                    // of every approver count.
                    queryapproveinvoices = GetInvoicesAllFields(m_DataContext, ToApproveInvoices(m_DataContext, KingConfigID, 0));
                    if (CheckForApproverEdited)
                    {
                        foreach (InvoiceDAL invoice in queryapproveinvoices)
                        {
                            invoice.ApproverEdited = ApproverEdited(invoice.ID);
                        }
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// Invoices of one type and configuration whose workflow is finished (FactuurStatus 3 or 6,
        /// the statuses ToApproveInvoices leaves out) and that have an active approval row, of the
        /// given approver unless ApproverID is 0.
        /// </summary>
        public static List<InvoiceDAL> GetAllProcessedInvoicesByKingConfigID(string InvoiceType, long KingConfigID, long ApproverID)
        {
            List<InvoiceDAL> queryapproveinvoices = new List<InvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                try
                {
                    var approveinvs = m_DataContext.GetTable<SQL.ApproveInvoice>();
                    // Any tests for a qualifying row inside the invoice query, so an invoice with
                    // several qualifying rows still appears only once.
                    queryapproveinvoices = GetInvoicesAllFields(m_DataContext, m_DataContext.GetTable<SQL.BatchScannedInvoice>().Where(invoice =>
                        invoice.KingConfigID == KingConfigID
                        && invoice.InvoiceType == InvoiceType
                        && (invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.Goedgekeurd || invoice.FactuurStatus == (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing)
                        && approveinvs.Any(approveinvoice => approveinvoice.InvoiceID == invoice.ID
                            && approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                            && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                            && (ApproverID == 0 || approveinvoice.ApproverID == ApproverID))));
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// Invoices of the configuration still in the workflow, as GetToApproveInvoicesByKingConfigIDForTiles
        /// counts them: at least one active row (status below 50, not archived), of the given
        /// approver unless ApproverID is 0, and FactuurStatus not 3, 6 (unblocked in King, the
        /// finished status the portal methods use) or 99 (removed from the list).
        /// </summary>
        private static IQueryable<SQL.BatchScannedInvoice> ToApproveInvoices(DataContext m_DataContext, long KingConfigID, long ApproverID)
        {
            var approveinvs = m_DataContext.GetTable<SQL.ApproveInvoice>();
            // Returned as an IQueryable and not run here: callers add filters and
            // GetInvoicesAllFields executes it, so the context passed in must still be open then.
            // Any keeps one result per invoice however many rows match.
            return m_DataContext.GetTable<SQL.BatchScannedInvoice>().Where(invoice =>
                invoice.KingConfigID == KingConfigID
                && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Goedgekeurd && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geannuleerd
                && approveinvs.Any(approveinvoice => approveinvoice.InvoiceID == invoice.ID
                    && approveinvoice.ApprovalStatus < (int)Enums.Enums.ApproveInvoiceStatus.Verwerkt
                    && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                    && (ApproverID == 0 || approveinvoice.ApproverID == ApproverID)));
        }

        /// <summary>
        /// Loads the invoices with all fields and the administration code of their configuration
        /// (an invoice without an existing configuration is left out), ordered by ID, and sets ApprovalStatus and ApproveBeforeDate from their active rows
        /// (status not 99, not archived), read in one more query, as GetApprovalStatus does per
        /// invoice.
        /// </summary>
        private static List<InvoiceDAL> GetInvoicesAllFields(DataContext m_DataContext, IQueryable<SQL.BatchScannedInvoice> invoices)
        {
            // Inner join on the configuration: the nullable KingConfigID is compared with the key
            // cast to long?, and an invoice whose configuration row is missing drops out.
            List<InvoiceDAL> queryapproveinvoices = (from invoice in invoices
                                                     join kingconfig in m_DataContext.GetTable<SQL.KingConfig>()
                                                     on invoice.KingConfigID equals (long?)kingconfig.ID
                                                     orderby invoice.ID
                                                     select new InvoiceDAL
                                                     {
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
                                                         KingAdministratieCode = kingconfig.AdministratieCode,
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
                                                         MatchNumberType = Convert.ToInt32(invoice.MatchNumberType),
                                                         isReadyForExport = invoice.isReadyForExport,
                                                         ItemNumber = invoice.ItemNumber,
                                                         JournalrowReferenceNumber = invoice.JournalrowReferenceNumber,
                                                         CurrencyCode = invoice.CurrencyCode,
                                                         NotSureAboutVATCode = invoice.NotSureAboutVATCode,
                                                         TemporaryPDFLocation = invoice.TemporaryPDFLocation,
                                                         ProcessorQuestion = invoice.ProcessorQuestion,
                                                         DirectDebitInvoice = invoice.DirectDebitInvoice,
                                                         WarehouseCreditorNumber = invoice.WarehouseCreditorNumber,
                                                         EditedByApproverID = invoice.EditedByApproverID.GetValueOrDefault(0),
                                                         EditedFields = invoice.EditedFields,
                                                         CustomPaymentConditionType = invoice.CustomPaymentConditionType.GetValueOrDefault(0)
                                                     }).ToList();

            // Joining on the same invoices query repeats its filter in the database, so only rows
            // of the loaded invoices are read, in one round trip rather than one per invoice.
            // Ordering by ID puts each invoice's oldest row first.
            List<SQL.ApproveInvoice> approvals = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                                                  join invoice in invoices
                                                  on approveinvoice.InvoiceID equals invoice.ID
                                                  where approveinvoice.ApprovalStatus != (int)Enums.Enums.ApproveInvoiceStatus.Geannuleerd
                                                  && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                                                  orderby approveinvoice.ID
                                                  select approveinvoice).ToList();

            foreach (InvoiceDAL invoice in queryapproveinvoices)
            {
                // Rows are matched to invoices in memory. An invoice with no active rows gets an
                // empty list, so its status becomes Wachten and its ApproveBeforeDate the default
                // of that column's type.
                List<SQL.ApproveInvoice> approvelist = approvals.Where(x => x.InvoiceID == invoice.ID).ToList();
                invoice.ApprovalStatus = GetApproveInvoiceStatus(approvelist);
                invoice.ApproveBeforeDate = approvelist.Select(x => x.ApproveBeforeDate).FirstOrDefault();
            }

            return queryapproveinvoices;
        }

        /// <summary>
        /// The rows with their approver's administration, name, email and GUID, oldest first.
        /// </summary>
        private static List<WorkflowApproveInvoiceDAL> GetApproveInvoicesWithApprover(IQueryable<SQL.ApproveInvoice> approveinvoices, IQueryable<SQL.Approver> approvers)
        {
            // Inner join: rows whose approver is missing from the approvers query are dropped, and
            // KingConfigID comes from the approver, not from the invoice.
            return (from x in approveinvoices
                    join approver in approvers
                    on x.ApproverID equals approver.ID
                    orderby x.ID
                    select new WorkflowApproveInvoiceDAL
                    {
                        ID = x.ID,
                        KingConfigID = approver.KingConfigID,
                        AddedDate = x.AddedDate,
                        ApprovalStatus = (Enums.Enums.ApproveInvoiceStatus)x.ApprovalStatus,
                        ApproveBeforeDate = x.ApproveBeforeDate,
                        ApproverID = x.ApproverID,
                        ApproverName = approver.Name,
                        ApproverEmail = approver.Email,
                        ApproverGUID = approver.ApproverGUID,
                        Comments = x.Comments,
                        InvoiceID = x.InvoiceID,
                        LastUpdated = x.LastUpdated,
                        ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                        PortalApprovalGUID = x.PortalApprovalGUID,
                        ApproveOrder = x.ApproveOrder.GetValueOrDefault(),
                        DoNotBlockInvoice = x.DoNotBlockInvoice.GetValueOrDefault(),
                        MatchingRules = x.MatchingRules.GetValueOrDefault(),
                        MinimumApprovers = x.MinimumApprovers.GetValueOrDefault(),
                        InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                        InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                        SentDeletedToPortal = x.SentDeletedToPortal.GetValueOrDefault(false),
                        SentFinishedToPortal = x.SentFinishedToPortal.GetValueOrDefault(false),
                        ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                        ApproverGroupOrder = x.ApproverGroupOrder.GetValueOrDefault(0),
                        Archived = x.Archived.GetValueOrDefault(false),
                        LockForwarding = x.LockForwarding.GetValueOrDefault(false),
                        SyncToPortal = x.SyncToPortal.GetValueOrDefault(false),
                        CreatedByApproverID = x.CreateByApproverID.GetValueOrDefault(0),
                        CreatedByApproverComment = x.CreatedByApproverComment,
                        ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                        ForwardToApproverID = x.ForwardToApproverID.GetValueOrDefault(0),
                        TemporaryPDFLocation = x.TemporaryPDFLocation
                    }).ToList();
        }

        /// <summary>
        /// The user's own open rows (status Nieuw, not archived) on invoices of the given types
        /// still in the workflow (FactuurStatus not 3, 6 or 99), with the invoice's configuration in
        /// KingConfigID, kept only where PreviousUserApprovedInvoice lets the user act now.
        /// </summary>
        private static List<WorkflowApproveInvoiceDAL> GetOpenApprovalsByUserID(long UserID, params string[] InvoiceTypes)
        {
            List<WorkflowApproveInvoiceDAL> query = new List<WorkflowApproveInvoiceDAL>();

            using (DataContext m_DataContext = DatabaseDAL.Context)
            {
                // InvoiceTypes.Contains becomes an IN list in the query, and only rows in status
                // Nieuw count as open.
                query = (from approveinvoice in m_DataContext.GetTable<SQL.ApproveInvoice>()
                         join approver in m_DataContext.GetTable<SQL.Approver>()
                         on approveinvoice.ApproverID equals approver.ID
                         join invoice in m_DataContext.GetTable<SQL.BatchScannedInvoice>()
                         on approveinvoice.InvoiceID equals invoice.ID
                         where approver.UserID == UserID
                         && approveinvoice.ApprovalStatus == (int)Enums.Enums.ApproveInvoiceStatus.Nieuw
                         && (approveinvoice.Archived == false || approveinvoice.Archived == null)
                         && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Goedgekeurd && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.GedeblokkeerdInKing && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Geannuleerd
                         && InvoiceTypes.Contains(invoice.InvoiceType)
                         orderby approveinvoice.ID
                         select new WorkflowApproveInvoiceDAL
                         {
                             ID = approveinvoice.ID,
                             InvoiceID = approveinvoice.InvoiceID,
                             ApproverID = approveinvoice.ApproverID,
                             KingConfigID = invoice.KingConfigID
                         }).ToList();
            }

            // Runs after the context is disposed. PreviousUserApprovedInvoice opens its own
            // context and reloads all active rows of the invoice, one query per open row.
            foreach (WorkflowApproveInvoiceDAL approval in query)
            {
                approval.hasPreviousUserApprovedInvoice = PreviousUserApprovedInvoice(approval.InvoiceID, approval.ApproverID);
            }

            // Rows where an earlier approver still blocks the user are dropped, and the rest keep
            // the ID order of the query.
            return query.Where(x => x.hasPreviousUserApprovedInvoice).ToList();
        }
    }
}
