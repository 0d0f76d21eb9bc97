/*
 * Stores per-administration, per-creditor rules for reading invoice lines from a file: which
 * column holds each value and a few parsing flags. Loading maps a SplitRowConfigDAL row, found by
 * administration code, creditor number, match type and file type, onto this model, or returns null
 * when none exists. Saving and updating both pass through GenerateSplitRowConfigDAL. That method
 * decides whether the seven column references are stored as column ids or as the column names
 * looked up in the supplied list.
 */
using System;
using System.Linq;
using SELVINIA.DAL;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    public class SplitRowConfig : ObjectBase
    {
        public long ID { get; set; }

        public string AdministratieCode { get; set; }

        public string CreditorNumber { get; set; }

        public string SupplierArticleNumber { get; set; }

        /// <summary>
        /// The seven mapping strings from here to VATTotal hold either column ids or column names;
        /// once a row is saved, its UseColumnId says which.
        /// </summary>
        public string VATPercentage { get; set; }

        public string InvoiceQuantity { get; set; }

        public string InvoiceCost { get; set; }

        public string LineDescription { get; set; }

        public string LineAmount { get; set; }

        public string VATTotal { get; set; }

        public string MatchType { get; set; }

        public bool LineIncludesVAT { get; set; }

        public bool Enabled { get; set; }

        public bool UseColumnId { get; set; }

        public bool FirstLineAreValues { get; set; }

        public bool TrimDescription { get; set; }

        public string FileType { get; set; }


        /// <summary>
        /// Rethrows any DAL exception unchanged; a missing row gives null.
        /// </summary>
        public static SplitRowConfig GetSplitRowConfigByCreditorAndAdministratieCode(string AdministratieCode, string CreditorNumber, string MatchType, string FileType)
        {
            try
            {
                SplitRowConfigDAL db = SplitRowConfigDAL.GetSplitRowConfigByCreditorAndAdministratieCode(
                    AdministratieCode, CreditorNumber, MatchType, FileType);
                if (db != null)
                {
                    var splitrowconfig = new SplitRowConfig();
                    {
                        splitrowconfig.ID = db.ID;
                        splitrowconfig.AdministratieCode = db.AdministratieCode;
                        splitrowconfig.CreditorNumber = db.CreditorNumber;
                        splitrowconfig.InvoiceCost = db.InvoiceCost;
                        splitrowconfig.InvoiceQuantity = db.InvoiceQuantity;
                        splitrowconfig.SupplierArticleNumber = db.SupplierArticleNumber;
                        splitrowconfig.VATPercentage = db.VATPercentage;
                        splitrowconfig.LineDescription = db.LineDescription;
                        splitrowconfig.MatchType = db.MatchType;
                        splitrowconfig.LineAmount = db.LineAmount;
                        splitrowconfig.VATTotal = db.VATTotal;
                        splitrowconfig.LineIncludesVAT = db.LineIncludesVAT;
                        splitrowconfig.Enabled = db.Enabled;
                        splitrowconfig.UseColumnId = db.UseColumnId;
                        splitrowconfig.FirstLineAreValues = db.FirstLineAreValues;
                        splitrowconfig.TrimDescription = db.TrimDescription;
                        splitrowconfig.FileType = db.FileType;
                    }
                    return splitrowconfig;
                }

            }
            catch (Exception)
            {
                throw;
            }
            return null;
        }

        /// <summary>
        /// Inserts a new row. A null excelcolumn returns 0 without touching the DAL, and
        /// columnNames is read only when names are to be stored.
        /// </summary>
        public static long SaveSplitRowConfig(SplitRowConfig excelcolumn, FullyObservableCollection<SplitRowColumn> columnNames)
        {
            SplitRowConfigDAL db = new SplitRowConfigDAL();
            if (excelcolumn != null)
            {
                db = GenerateSplitRowConfigDAL(db, excelcolumn, columnNames);
                return SplitRowConfigDAL.SaveSplitRowConfig(db);

            }
            return 0;
        }

        public static long UpdateSplitRowConfig(SplitRowConfig excelcolumn, FullyObservableCollection<SplitRowColumn> columnNames)
        {
            SplitRowConfigDAL db = new SplitRowConfigDAL();
            if (excelcolumn != null)
            {
                // The id must be set here because GenerateSplitRowConfigDAL copies every other
                // field but not ID.
                db.ID = excelcolumn.ID;
                db = GenerateSplitRowConfigDAL(db, excelcolumn, columnNames);
                return SplitRowConfigDAL.UpdateSplitRowConfig(db);
            }
            return 0;
        }

        /// <summary>
        /// Copies the flags and then fills the seven mapping fields. Names are stored only when the
        /// caller did not ask for ids and the match type is not "WAR". In that case each id is
        /// looked up in columnNames and replaced by that column's Value, or null when no column has
        /// that id. A null columnNames throws in that branch.
        /// </summary>
        private static SplitRowConfigDAL GenerateSplitRowConfigDAL(SplitRowConfigDAL db, SplitRowConfig excelcolumn, FullyObservableCollection<SplitRowColumn> columnNames)
        {
            db.AdministratieCode = excelcolumn.AdministratieCode;
            db.CreditorNumber = excelcolumn.CreditorNumber;
            db.MatchType = excelcolumn.MatchType;
            db.Enabled = excelcolumn.Enabled;
            db.UseColumnId = excelcolumn.UseColumnId;
            db.FirstLineAreValues = excelcolumn.FirstLineAreValues;
            db.LineIncludesVAT = excelcolumn.LineIncludesVAT;
            db.TrimDescription = excelcolumn.TrimDescription;
            db.FileType = excelcolumn.FileType;
            // db.UseColumnId was just copied from excelcolumn, so this tests the caller's choice.
            if (!db.UseColumnId && db.MatchType != "WAR")
            {
                db.InvoiceCost = columnNames.FirstOrDefault(x => x.Id == excelcolumn.InvoiceCost)?.Value;
                db.InvoiceQuantity = columnNames.FirstOrDefault(x => x.Id == excelcolumn.InvoiceQuantity)?.Value;
                db.SupplierArticleNumber = columnNames.FirstOrDefault(x => x.Id == excelcolumn.SupplierArticleNumber)?.Value;
                db.VATPercentage = columnNames.FirstOrDefault(x => x.Id == excelcolumn.VATPercentage)?.Value;
                db.LineDescription = columnNames.FirstOrDefault(x => x.Id == excelcolumn.LineDescription)?.Value;
                db.LineAmount = columnNames.FirstOrDefault(x => x.Id == excelcolumn.LineAmount)?.Value;
                db.VATTotal = columnNames.FirstOrDefault(x => x.Id == excelcolumn.VATTotal)?.Value;

                // Any resolved name longer than 50 characters makes the whole mapping fall back to
                // ids, so all seven fields keep one form. Example: a 60-character LineDescription
                // header sets UseColumnId to true and stores all seven ids, even where the other
                // names were short.
                if ((db.InvoiceCost?.Length > 50) || (db.InvoiceQuantity?.Length > 50) || (db.SupplierArticleNumber?.Length > 50) || (db.VATPercentage?.Length > 50)
                    || (db.LineDescription?.Length > 50) || (db.LineAmount?.Length > 50) || db.VATTotal?.Length > 50)
                {
                    db.UseColumnId = true;
                    db.InvoiceCost = excelcolumn.InvoiceCost;
                    db.InvoiceQuantity = excelcolumn.InvoiceQuantity;
                    db.SupplierArticleNumber = excelcolumn.SupplierArticleNumber;
                    db.VATPercentage = excelcolumn.VATPercentage;
                    db.LineDescription = excelcolumn.LineDescription;
                    db.LineAmount = excelcolumn.LineAmount;
                    db.VATTotal = excelcolumn.VATTotal;
                }
            }
            else
            {
                // Ids are stored, also for a "WAR" mapping that asked for names, so they are read back
                // as ids.
                db.UseColumnId = true;
                db.InvoiceCost = excelcolumn.InvoiceCost;
                db.InvoiceQuantity = excelcolumn.InvoiceQuantity;
                db.SupplierArticleNumber = excelcolumn.SupplierArticleNumber;
                db.VATPercentage = excelcolumn.VATPercentage;
                db.LineDescription = excelcolumn.LineDescription;
                db.LineAmount = excelcolumn.LineAmount;
                db.VATTotal = excelcolumn.VATTotal;
            }
            // Returns the same instance that was passed in, after filling it.
            return db;
        }
    }
}
