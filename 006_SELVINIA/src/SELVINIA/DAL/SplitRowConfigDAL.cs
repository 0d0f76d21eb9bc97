/*
 * Reads and stores SplitRowConfig rows, each identified by administration code, creditor number,
 * match type and file type. Each row holds string settings for article number, VAT percentage,
 * quantity, cost, description, line amount and VAT total, plus boolean flags. Every method opens
 * and disposes its own context from DatabaseDAL.Context. UpdateSplitRowConfig overwrites the row
 * with the object's ID, or calls SaveSplitRowConfig to insert one when no such row exists, so
 * callers can pass it both new and existing configs.
 */
using SQL;
using System;
using System.Data.SqlServerCe;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// Every field is copied in the read projection, the insert and the update, so a new column
    /// must be added in all three.
    /// </summary>
    public class SplitRowConfigDAL
    {
        /// <summary>
        /// UpdateSplitRowConfig looks rows up by this key; an ID with no row, such as 0 on a fresh
        /// object, makes it insert a new row instead.
        /// </summary>
        public long ID { get; set; }
        public string AdministratieCode { get; set; }
        public string CreditorNumber { get; set; }
        public string SupplierArticleNumber { get; set; }
        public string VATPercentage { get; set; }
        public string InvoiceQuantity { get; set; }
        public string InvoiceCost { get; set; }
        public string LineDescription { get; set; }
        public string LineAmount { get; set; }
        public string VATTotal { get; set; }
        public string MatchType { get; set; }
        public Boolean LineIncludesVAT { get; set; }
        public Boolean Enabled { get; set; }
        public Boolean UseColumnId { get; set; }
        public Boolean FirstLineAreValues { get; set; }
        public Boolean TrimDescription { get; set; }
        public string FileType { get; set; }

        /// <summary>
        /// Returns the row matching all four arguments, or null when none does. SingleOrDefault
        /// throws InvalidOperationException if two rows share the same four values, which can
        /// happen because SaveSplitRowConfig inserts without checking.
        /// </summary>
        public static SplitRowConfigDAL GetSplitRowConfigByCreditorAndAdministratieCode(string AdministratieCode, string CreditorNumber, string MatchType, string FileType)
        {
            SplitRowConfigDAL splitrowconfig = new SplitRowConfigDAL();

            using (var context = DAL.DatabaseDAL.Context)
            {
                try
                {
                    splitrowconfig = context.GetTable<SplitRowConfig>().Where(column => column.AdministratieCode == AdministratieCode && column.CreditorNumber == CreditorNumber && column.MatchType == MatchType && column.FileType == FileType).Select(x => new SplitRowConfigDAL()
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        SupplierArticleNumber = x.SupplierArticleNumber,
                        VATPercentage = x.VATPercentage,
                        InvoiceQuantity = x.InvoiceQuantity,
                        InvoiceCost = x.InvoiceCost,
                        LineDescription = x.LineDescription,
                        MatchType = x.MatchType,
                        VATTotal = x.VATTotal,
                        LineAmount = x.LineAmount,
                        LineIncludesVAT = (Boolean)x.LineIncludesVAT,
                        Enabled = (Boolean)x.Enabled,
                        UseColumnId = (Boolean)x.UseColumnId,
                        FirstLineAreValues = (Boolean)x.FirstLineAreValues,
                        TrimDescription = (Boolean)x.TrimDescription,
                        FileType = x.FileType,
                    }).SingleOrDefault();
                }
                catch {
                    throw;
                }
            }
            return splitrowconfig;
        }

        /// <summary>
        /// Always inserts a new row, even when one with the same four key values already exists.
        /// </summary>
        public static long SaveSplitRowConfig(SplitRowConfigDAL excelcolumn)
        {
            using (var context = DAL.DatabaseDAL.Context)
            {
                var excelcol = new SplitRowConfig
                {
                    AdministratieCode = excelcolumn.AdministratieCode,
                    CreditorNumber = excelcolumn.CreditorNumber,
                    InvoiceCost = excelcolumn.InvoiceCost,
                    InvoiceQuantity = excelcolumn.InvoiceQuantity,
                    SupplierArticleNumber = excelcolumn.SupplierArticleNumber,
                    VATPercentage = excelcolumn.VATPercentage,
                    LineDescription = excelcolumn.LineDescription,
                    MatchType = excelcolumn.MatchType,
                    VATTotal = excelcolumn.VATTotal,
                    LineAmount = excelcolumn.LineAmount,
                    LineIncludesVAT = excelcolumn.LineIncludesVAT,
                    Enabled = excelcolumn.Enabled,
                    UseColumnId = excelcolumn.UseColumnId,
                    FirstLineAreValues = excelcolumn.FirstLineAreValues,
                    TrimDescription = excelcolumn.TrimDescription,
                    FileType = excelcolumn.FileType
                };

                context.GetTable<SplitRowConfig>().InsertOnSubmit(excelcol);
                context.SubmitChanges();

                // The ID is read after SubmitChanges, which is when LINQ to SQL writes a
                // database-generated key back into the entity.
                return excelcol.ID;
            }
        }

        public static long UpdateSplitRowConfig(SplitRowConfigDAL excelcolumn)
        {
            long result;
            using (var context = DAL.DatabaseDAL.Context)
            {
                var excelcol = context.GetTable<SplitRowConfig>().Where(column => column.ID == excelcolumn.ID).SingleOrDefault();

                if (excelcol != null)
                {
                    // Every field is overwritten, blank strings included, unlike
                    // ScanDataRedirectDAL.SaveRedirect, which skips blank values.
                    excelcol.AdministratieCode = excelcolumn.AdministratieCode;
                    excelcol.InvoiceCost = excelcolumn.InvoiceCost;
                    excelcol.CreditorNumber = excelcolumn.CreditorNumber;
                    excelcol.InvoiceQuantity = excelcolumn.InvoiceQuantity;
                    excelcol.SupplierArticleNumber = excelcolumn.SupplierArticleNumber;
                    excelcol.VATPercentage = excelcolumn.VATPercentage;
                    excelcol.LineDescription = excelcolumn.LineDescription;
                    excelcol.MatchType = excelcolumn.MatchType;
                    excelcol.VATTotal = excelcolumn.VATTotal;
                    excelcol.LineAmount = excelcolumn.LineAmount;
                    excelcol.LineIncludesVAT = excelcolumn.LineIncludesVAT;
                    excelcol.Enabled = excelcolumn.Enabled;
                    excelcol.UseColumnId = excelcolumn.UseColumnId;
                    excelcol.FirstLineAreValues = excelcolumn.FirstLineAreValues;
                    excelcol.TrimDescription = excelcolumn.TrimDescription;
                    excelcol.FileType = excelcolumn.FileType;
                    context.SubmitChanges();
                    // Convert.ToInt32 throws OverflowException for IDs above 2147483647; smaller
                    // IDs come back unchanged, widened to long.
                    result = Convert.ToInt32(excelcol.ID);
                }
                else
                {
                    // SaveSplitRowConfig opens a second context while this one is still open. The
                    // ID returned is the new row's, not excelcolumn.ID: for example, an object
                    // with ID 0 comes back with the newly generated key.
                    result = SaveSplitRowConfig(excelcolumn);
                }
            }
            return result;

        }
    }
}
