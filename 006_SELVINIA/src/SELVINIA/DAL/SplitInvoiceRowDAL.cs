/*
 * Maps rows of the SplitInvoiceTotal table to and from this flat object, so one class holds both
 * the row data and the queries that load and save it. Each method opens its own context from
 * DatabaseDAL.Context inside a using block, so nothing is shared between calls and no entity is
 * held after a method returns. Reads copy columns into new instances. Nullable flags become false
 * or 0, and the decimal amount columns fall back to their older string columns through
 * ConvertDecimalField. Writes look a row up by ID and either overwrite it or insert a new one. The
 * approver-edit columns and the project mutation number can also be set on their own by the two
 * Set methods.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Linq;
using System.Threading.Tasks;
using SQL;
using SELVINIA.Helpers;

namespace SELVINIA.DAL
{
    /// <summary>
    /// The query methods are instance methods but read no instance state, so any instance, even a
    /// new empty one, can call them.
    /// </summary>
    public class SplitInvoiceRowDAL
    {
        public long ID { get; set; }

        public string KingVATCode { get; set; }

        public string LineLedgerNumber { get; set; }

        /// <summary>
        /// Read from the decimal Total column, or from the older string LineTotal column when Total
        /// is null. Writes go only to Total.
        /// </summary>
        public decimal? LineTotal { get; set; }

        public string LineCurrencyCode { get; set; }

        /// <summary>
        /// Read from VATTariff, falling back to the string LineVATTarriff column when VATTariff is
        /// null. Writes go only to VATTariff.
        /// </summary>
        public decimal? LineVATTarriff { get; set; }

        /// <summary>
        /// Read from VATTotal with the same string fallback. Writes go only to VATTotal.
        /// </summary>
        public decimal? LineVATTotal { get; set; }

        public string RowDescription { get; set; }

        public long ScannedInvoiceID { get; set; }

        public bool VATIncluded { get; set; }

        public string RowBookingDate { get; set; }

        /// <summary>
        /// Rows where this is true are the ones GetSavedSplitInvoicesByCreditorID picks up for a
        /// creditor.
        /// </summary>
        public bool? RememberForThisCreditor { get; set; }

        public string LineType { get; set; }

        public string LineInvoiceReference { get; set; }

        /// <summary>
        /// Indicates whether the approver has edited this splitrow
        /// </summary>
        public bool ApproverEdited { get; set; }

        /// <summary>
        /// Filled from the EditedSplitRow column and written only by SetSplitrowEditByApprover.
        /// </summary>
        public string EditedSplitRowFields { get; set; }

        /// <summary>
        /// A null column is read as 0. Only GetSplitInvoicesByInvoiceID fills this value; the other
        /// reads leave it at 0.
        /// </summary>
        public long EditedByApproverID { get; set; }

        public string ProjectCode { get; set; }

        public string SubProjectCode { get; set; }

        public string ProjectTariffCode { get; set; }

        public string ProjectDescription { get; set; }

        public string ProjectCategories { get; set; }
        
        /// <summary>
        /// A null DirectCost column is read as false.
        /// </summary>
        public bool DirectCost { get; set; }

        public string ProjectMutationNumber { get; set; }

        /// <summary>
        /// Loads every row of one scanned invoice in ascending ID order. If CheckForApproverEdited
        /// is true, it also sets ApproverEdited on each row. Returns an empty list when the invoice
        /// has no rows.
        /// </summary>
        public List<SplitInvoiceRowDAL> GetSplitInvoicesByInvoiceID(long scannedinvoiceid, bool CheckForApproverEdited)
        {
            List<SplitInvoiceRowDAL> returnsplitinvoice = new List<SplitInvoiceRowDAL>();

            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    // ConvertDecimalField runs on each projected row, so old rows that only hold
                    // string amounts still come back with decimal values.
                    returnsplitinvoice = (from x in con.GetTable<SplitInvoiceTotal>().OrderBy(splitinvoice => splitinvoice.ID).Where(splitinvoice => splitinvoice.ScannedInvoiceID == scannedinvoiceid)
                                          select new SplitInvoiceRowDAL() { ID = x.ID, KingVATCode = x.KingVATCode,
                                                                            LineLedgerNumber = x.LineLedgerNumber, 
                                                                            LineTotal = ConvertDecimalField(x.Total, x.LineTotal), 
                                                                            LineCurrencyCode = x.LineCurrencyCode, 
                                                                            LineVATTarriff = ConvertDecimalField(x.VATTariff, x.LineVATTarriff),
                                                                            LineVATTotal = ConvertDecimalField(x.VATTotal, x.LineVATTotal),
                                                                            RowBookingDate = x.RowBookingDate, 
                                                                            RowDescription = x.RowDescription,
                                                                            ScannedInvoiceID = x.ScannedInvoiceID,
                                                                            VATIncluded = x.VATIncluded,
                                                                            RememberForThisCreditor = x.RememberForThisCreditor,
                                                                            LineType = x.LineType,
                                                                            LineInvoiceReference = x.LineInvoiceReference,
                                                                            EditedSplitRowFields = x.EditedSplitRow,
                                                                            EditedByApproverID = x.EditedByApproverID == null ? 0 : (long)x.EditedByApproverID ,
                                                                            ProjectCode = x.ProjectCode,
                                                                            SubProjectCode = x.SubProjectCode,
                                                                            ProjectTariffCode = x.ProjectTariffCode,
                                                                            ProjectDescription = x.ProjectDescription,
                                                                            ProjectCategories = x.ProjectCategories,
                                                                            DirectCost = x.DirectCost == null ? false: (bool)x.DirectCost,
                                                                            ProjectMutationNumber = x.ProjectMutationNumber
                                          }).ToList();
                }
                catch
                {
                    throw;
                }
            }
            //now check for every row if the Approver has edited it
            Parallel.ForEach(returnsplitinvoice, currentSplitRow =>
            {
                // The flag is tested inside the loop body, so the loop still visits every row when
                // it is false. In that case each row keeps ApproverEdited false.
                if (CheckForApproverEdited)
                    try
                    {
                        // Each call opens its own context and re-reads the row by ID. An exception
                        // for one row is swallowed, so that row keeps ApproverEdited false while
                        // the others carry on. Each iteration writes only to its own row object,
                        // so the parallel writes never touch the same instance.
                        currentSplitRow.ApproverEdited = DidApproverEdit(currentSplitRow.ID);
                    }
                    catch (Exception) { }
            });
            // Rows keep the ID order of the query, because the parallel loop only changes a field
            // on each row and does not reorder the list.
            return returnsplitinvoice;
        }

        /// <summary>
        /// FirstOrDefault on the nullable column yields null both when no row has that ID and when
        /// the column is null. The result is true only for a non-null, non-zero value. For example,
        /// 42 gives true, while 0 or null gives false.
        /// </summary>
        static bool DidApproverEdit(long SplitRowID)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                var edited = con.GetTable<SplitInvoiceTotal>().Where(splitrow => splitrow.ID == SplitRowID)
                                                        .Select(splitrow => splitrow.EditedByApproverID).FirstOrDefault();
                if (edited != null && edited != 0)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// These values have been moved from nvarchar to decimal, so a conversion has to take place for missing old decimal fields
        /// </summary>
        static decimal? ConvertDecimalField(decimal? NewField, string OldField)
        {
            // The new decimal value wins whenever it is present, for example 5m with an old value
            // of "7" gives 5m. When it is null and the old string is empty or whitespace, the
            // result stays null. Only a null decimal with some old text goes through
            // ConvertToCurrency.
            if (!NewField.HasValue && !String.IsNullOrWhiteSpace(OldField))
                return OldField.ConvertToCurrency();
            return NewField;
        }

        /// <summary>
        /// Returns the remembered split rows from the most recent invoice, by highest
        /// ScannedInvoiceID, of one creditor within one KingConfigID. Callers can use them as a
        /// template for a new invoice.
        /// </summary>
        public List<SplitInvoiceRowDAL> GetSavedSplitInvoicesByCreditorID(int kingconfigid, string creditornumber)
        {
            List <SplitInvoiceRowDAL> returnsplitinvoice = new List<SplitInvoiceRowDAL> ();

            using (DataContext con = DatabaseDAL.Context)
            {
                // The first query joins split rows to BatchScannedInvoice on ScannedInvoiceID. It
                // filters on creditor number, KingConfigID and RememberForThisCreditor, then takes
                // the highest ScannedInvoiceID. With no match, FirstOrDefault yields the default
                // value of that ID type, and the second query filters on that value.
                try
                {
                    //get the last used splitlist
                    var previousinvoiceid = con.GetTable<SplitInvoiceTotal>().Join(con.GetTable<BatchScannedInvoice>(),
                                                     SplitInvoice => SplitInvoice.ScannedInvoiceID,
                                                     invoice => invoice.ID,
                                                     (savedsplitinvoice, invoice) => new { savedsplitinvoice, invoice })
                                          .Where(x => x.invoice.CreditorNumber == creditornumber
                                                  && x.invoice.KingConfigID == kingconfigid
                                                  && x.savedsplitinvoice.RememberForThisCreditor == true)
                                          .OrderByDescending(h => h.savedsplitinvoice.ScannedInvoiceID)
                                          .Select(x => x.savedsplitinvoice.ScannedInvoiceID).FirstOrDefault();

                    // Only rows of that single invoice with RememberForThisCreditor true are
                    // copied, in ID order. LineTotal, EditedSplitRowFields and EditedByApproverID
                    // are not copied, so they stay null, null and 0. The original row IDs are
                    // kept, and UpdateOrCreateSplitInvoiceRow matches rows on ID.
                    returnsplitinvoice = (from x in con.GetTable<SplitInvoiceTotal>().OrderBy(splitinvoice => splitinvoice.ID).Where(splitinvoice => splitinvoice.ScannedInvoiceID == previousinvoiceid && splitinvoice.RememberForThisCreditor == true)
                                          select new SplitInvoiceRowDAL()
                                          {
                                              ID = x.ID,
                                              KingVATCode = x.KingVATCode,
                                              LineLedgerNumber = x.LineLedgerNumber,
                                              LineCurrencyCode = x.LineCurrencyCode,
                                              LineVATTarriff = ConvertDecimalField(x.VATTariff, x.LineVATTarriff),
                                              LineVATTotal = ConvertDecimalField(x.VATTotal, x.LineVATTotal),
                                              RowBookingDate = x.RowBookingDate,
                                              RowDescription = x.RowDescription,
                                              ScannedInvoiceID = x.ScannedInvoiceID,
                                              VATIncluded = x.VATIncluded,
                                              RememberForThisCreditor = x.RememberForThisCreditor,
                                              LineType = x.LineType,
                                              LineInvoiceReference = x.LineInvoiceReference,
                                              ProjectCode = x.ProjectCode,
                                              SubProjectCode = x.SubProjectCode,
                                              ProjectTariffCode = x.ProjectTariffCode,
                                              ProjectDescription = x.ProjectDescription,
                                              ProjectCategories = x.ProjectCategories,
                                              DirectCost = x.DirectCost == null ? false : (bool)x.DirectCost,
                                              ProjectMutationNumber = x.ProjectMutationNumber
                                          }).ToList();
                }
                catch
                {
                    throw;
                }
            }
            return returnsplitinvoice;
        }

        /// <summary>
        /// Matches on ID only. An existing row is overwritten field by field and its ID is
        /// returned. Any other ID, including 0, inserts a new row, and the argument's ID is not
        /// copied onto that row.
        /// </summary>
        public long UpdateOrCreateSplitInvoiceRow(SplitInvoiceRowDAL splitinvoice)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    SplitInvoiceTotal dbchanges = (from change in con.GetTable<SplitInvoiceTotal>().Where(change => change.ID == splitinvoice.ID)
                                                   select change).FirstOrDefault();

                    // EditedByApproverID and EditedSplitRow are not assigned in either branch, so
                    // an update keeps any approver edit marks already stored.
                    if (dbchanges != null)
                    {
                        dbchanges.KingVATCode = splitinvoice.KingVATCode;
                        // Text values pass through the Left helper with a fixed length per column
                        // before storage. These fields use the same lengths in the insert branch.
                        dbchanges.LineLedgerNumber = splitinvoice.LineLedgerNumber.Left(20);
                        // Amounts are written only to the decimal columns; the old string columns
                        // are left as they are.
                        dbchanges.Total = splitinvoice.LineTotal;
                        dbchanges.LineCurrencyCode = splitinvoice.LineCurrencyCode;
                        dbchanges.VATTariff = splitinvoice.LineVATTarriff;
                        dbchanges.VATTotal = splitinvoice.LineVATTotal;
                        dbchanges.RowBookingDate = splitinvoice.RowBookingDate;
                        dbchanges.RowDescription = splitinvoice.RowDescription.Left(200);
                        dbchanges.ScannedInvoiceID = splitinvoice.ScannedInvoiceID;
                        dbchanges.VATIncluded = splitinvoice.VATIncluded;
                        dbchanges.RememberForThisCreditor = splitinvoice.RememberForThisCreditor;
                        dbchanges.LineType = splitinvoice.LineType;
                        dbchanges.LineInvoiceReference = splitinvoice.LineInvoiceReference.Left(40);
                        dbchanges.ProjectCode = splitinvoice.ProjectCode.Left(10);
                        dbchanges.SubProjectCode = splitinvoice.SubProjectCode.Left(40);
                        dbchanges.ProjectTariffCode = splitinvoice.ProjectTariffCode.Left(20);
                        dbchanges.ProjectDescription = splitinvoice.ProjectDescription.Left(4000);
                        dbchanges.ProjectCategories = splitinvoice.ProjectCategories.Left(4000);
                        dbchanges.DirectCost = splitinvoice.DirectCost;
                        // ProjectMutationNumber is stored as given here, whereas the insert branch
                        // passes it through Left(10).
                        dbchanges.ProjectMutationNumber = splitinvoice.ProjectMutationNumber;

                        // All assignments above are tracked by the context and sent in this single
                        // SubmitChanges call.
                        con.SubmitChanges();
                        return dbchanges.ID;
                    }
                    else
                    {
                        // Insert new splitinvoice
                        SQL.SplitInvoiceTotal newsplitinvoice = new SQL.SplitInvoiceTotal
                        {
                            KingVATCode = splitinvoice.KingVATCode,
                            LineLedgerNumber = splitinvoice.LineLedgerNumber.Left(20),
                            Total = splitinvoice.LineTotal,
                            VATTariff = splitinvoice.LineVATTarriff,
                            VATTotal = splitinvoice.LineVATTotal,
                            LineCurrencyCode = splitinvoice.LineCurrencyCode,
                            RowBookingDate = splitinvoice.RowBookingDate,
                            RowDescription = splitinvoice.RowDescription.Left(200),
                            ScannedInvoiceID = splitinvoice.ScannedInvoiceID,
                            VATIncluded = splitinvoice.VATIncluded,
                            RememberForThisCreditor = splitinvoice.RememberForThisCreditor,
                            LineType = splitinvoice.LineType,
                            LineInvoiceReference = splitinvoice.LineInvoiceReference.Left(40),
                            ProjectCode = splitinvoice.ProjectCode.Left(10),
                            SubProjectCode = splitinvoice.SubProjectCode.Left(40),
                            ProjectTariffCode = splitinvoice.ProjectTariffCode.Left(20),
                            ProjectDescription = splitinvoice.ProjectDescription.Left(4000),
                            ProjectCategories = splitinvoice.ProjectCategories.Left(4000),
                            DirectCost = splitinvoice.DirectCost,
                            ProjectMutationNumber = splitinvoice.ProjectMutationNumber.Left(10)
                        };

                        con.GetTable<SplitInvoiceTotal>().InsertOnSubmit(newsplitinvoice);
                        con.SubmitChanges();
                        // The initializer sets no ID, so the value returned is whatever the entity
                        // holds after SubmitChanges has run the insert.
                        return newsplitinvoice.ID;
                    }

                }

                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Returns true when a row with this ID was found and deleted, and false when no row has
        /// that ID. Database errors are not caught.
        /// </summary>
        public bool DeleteSplitInvoiceRow(long splitinvoicerowid)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                SplitInvoiceTotal dbchanges = (from change in con.GetTable<SplitInvoiceTotal>().Where(change => change.ID == splitinvoicerowid) select change).FirstOrDefault();

                if (dbchanges != null)
                {
                    con.GetTable<SplitInvoiceTotal>().DeleteOnSubmit(dbchanges);
                    con.SubmitChanges();
                    return true;
                }
                return false;
            }
        }


        /// <summary>
        /// Returns null when no row matches. EditedByApproverID is not copied, so it stays 0 and
        /// ApproverEdited stays false on the result.
        /// </summary>
        public SplitInvoiceRowDAL GetSplitrowByID(long SplitInvoiceRowID)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                 SplitInvoiceRowDAL returnsplitrow = (
                                                    from change in con.GetTable<SplitInvoiceTotal>().Where(change => change.ID == SplitInvoiceRowID)
                                                    select
                                                    new SplitInvoiceRowDAL()
                                                    {
                                                        ID = change.ID,
                                                        KingVATCode = change.KingVATCode,
                                                        LineLedgerNumber = change.LineLedgerNumber,
                                                        LineCurrencyCode = change.LineCurrencyCode,
                                                        LineTotal = ConvertDecimalField(change.Total, change.LineTotal),
                                                        LineVATTarriff = ConvertDecimalField(change.VATTariff, change.LineVATTarriff),
                                                        LineVATTotal = ConvertDecimalField(change.VATTotal, change.LineVATTotal),
                                                        RowBookingDate = change.RowBookingDate,
                                                        RowDescription = change.RowDescription,
                                                        ScannedInvoiceID = change.ScannedInvoiceID,
                                                        VATIncluded = change.VATIncluded,
                                                        RememberForThisCreditor = change.RememberForThisCreditor,
                                                        LineType = change.LineType,
                                                        LineInvoiceReference = change.LineInvoiceReference,
                                                        EditedSplitRowFields = change.EditedSplitRow,
                                                        ProjectCode = change.ProjectCode,
                                                        SubProjectCode = change.SubProjectCode,
                                                        ProjectTariffCode = change.ProjectTariffCode,
                                                        ProjectDescription = change.ProjectDescription,
                                                        ProjectCategories = change.ProjectCategories,
                                                        DirectCost = change.DirectCost == null ? false : (bool)change.DirectCost,
                                                        ProjectMutationNumber = change.ProjectMutationNumber
                                                    }
                                                ).FirstOrDefault();

                 return returnsplitrow;
            }
        }

        /// <summary>
        /// Writes the approver ID and the edited-fields text together in one submit. Returns true
        /// even when no row has the ID. Database exceptions reach the caller.
        /// </summary>
        public bool SetSplitrowEditByApprover(long SplitInvoiceRowID, long EditedByApproverID, string EditedFields)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    SplitInvoiceTotal dbchanges = (from change in con.GetTable<SplitInvoiceTotal>().Where(change => change.ID == SplitInvoiceRowID)
                                                    select change).FirstOrDefault();

                    if(dbchanges != null)
                    {
                        dbchanges.EditedByApproverID = EditedByApproverID;
                        dbchanges.EditedSplitRow = EditedFields;
                        con.SubmitChanges();
                    }
                }
                catch
                {
                    throw;
                }
                return true;
            }
        }

        /// <summary>
        /// Stores the value as given, without the Left helper. Returns true whether or not a row
        /// with that ID exists.
        /// </summary>
        public bool SetProjectMutationNumber(long SplitInvoiceRowID, string ProjectMutationNumber)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    SplitInvoiceTotal dbchanges = (from change in con.GetTable<SplitInvoiceTotal>().Where(change => change.ID == SplitInvoiceRowID)
                                                   select change).FirstOrDefault();

                    if (dbchanges != null)
                    {
                        dbchanges.ProjectMutationNumber = ProjectMutationNumber;
                        con.SubmitChanges();
                    }
                }
                catch
                {
                    throw;
                }
                return true;
            }
        }
    }
}
