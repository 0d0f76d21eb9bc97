/*
 * Maps rows of the ScanDataRedirect table into plain objects and writes them back. Each row ties a
 * creditor number and administration code to old and new VAT numbers, old and new external
 * customer IDs, an invoice number style and a payment condition type. Each static method opens its
 * own context from DatabaseDAL.Context and disposes it before returning, so the objects handed out
 * are detached copies. The reads filter by administration code plus a VAT value or creditor
 * number. SaveRedirect inserts or updates the row for a creditor number and administration code
 * pair, changing only the fields the caller filled in.
 */
using SQL;
using System;
using System.Collections.Generic;
using System.Data.Linq.SqlClient;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// The same nine fields are projected in all three read methods and copied in both branches of
    /// SaveRedirect, so a new column has to be added in each of those places.
    /// </summary>
    public class ScanDataRedirectDAL
    {
        public long ID { get; set; }
        public string CreditorNumber { get; set; }
        /// <summary>
        /// OldVAT is the value CheckVATRedirect searches on; NewVAT is the value
        /// GetMissingVATIfRegExDidNotFind compares with the caller's own VAT ID.
        /// </summary>
        public string OldVAT { get; set; }
        public string NewVAT { get; set; }
        public string InvoiceNumberStyle { get; set; }
        public string OldExternalCustomerID { get; set; }
        public string NewExternalCustomerID { get; set; }
        public string AdministratieCode { get; set; }
        /// <summary>
        /// 0 means no value: the reads turn a null column into 0, and SaveRedirect never writes 0,
        /// so a stored type cannot be set back to 0 through this class.
        /// </summary>
        public int CustomPaymentConditionType { get; set; }

        /// <summary>
        /// Returns every row of the administration code whose NewVAT is set and differs from
        /// OwnVatID after dots and spaces are removed from OwnVatID; for example, "NL 1234.56" is
        /// compared as "NL123456". Only the argument is normalised, so a stored NewVAT containing
        /// dots never equals it and is always returned. The result is an empty list when nothing
        /// matches.
        /// </summary>
        public static List<ScanDataRedirectDAL> GetMissingVATIfRegExDidNotFind(string OwnVatID, string AdministratieCode)
        {
            List<ScanDataRedirectDAL> scandataredirect = new List<ScanDataRedirectDAL>();

            // ToList runs the query before the using block disposes the context; returning the
            // query unexecuted would run it against a disposed context.
            using (var context = DAL.DatabaseDAL.Context)
            {
                try
                {
                    scandataredirect = context.GetTable<ScanDataRedirect>().Where(data => data.NewVAT != null).Where(data => data.NewVAT != OwnVatID.Replace(".", "").Replace(" ", "")).Where(data => data.AdministratieCode == AdministratieCode).Select(x => new ScanDataRedirectDAL()
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        InvoiceNumberStyle = x.InvoiceNumberStyle,
                        NewExternalCustomerID = x.NewExternalCustomerID,
                        NewVAT = x.NewVAT,
                        OldExternalCustomerID = x.OldExternalCustomerID,
                        OldVAT = x.OldVAT,
                        CustomPaymentConditionType = x.CustomPaymentConditionType ?? 0,
                    }).ToList();
                }
                catch {
                    throw;
                }
            }
            return scandataredirect;
        }

        /// <summary>
        /// Finds a row of this administration code whose OldVAT equals the argument and whose
        /// creditor number is not empty. FirstOrDefault replaces the placeholder object, so callers
        /// get null rather than an empty object when nothing matches. No ordering is applied, so
        /// with several matches the database decides which row comes back.
        /// </summary>
        public static ScanDataRedirectDAL CheckVATRedirect(string OldVAT, string AdministratieCode)
        {
            ScanDataRedirectDAL scandataredirect = new ScanDataRedirectDAL();

            using (var context = DAL.DatabaseDAL.Context)
            {
                try
                {
                    scandataredirect = context.GetTable<ScanDataRedirect>().Where(data => data.OldVAT == OldVAT).Where(data => data.AdministratieCode == AdministratieCode).Where(data => data.CreditorNumber != "").Select(x => new ScanDataRedirectDAL()
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        InvoiceNumberStyle = x.InvoiceNumberStyle,
                        NewExternalCustomerID = x.NewExternalCustomerID,
                        NewVAT = x.NewVAT,
                        OldExternalCustomerID = x.OldExternalCustomerID,
                        OldVAT = x.OldVAT,
                        CustomPaymentConditionType = x.CustomPaymentConditionType ?? 0,
                    }).FirstOrDefault();
                }
                catch {
                    throw;
                }
            }
            return scandataredirect;
        }
        /// <summary>
        /// Looks up by the same creditor number and administration code pair that SaveRedirect uses
        /// to find an existing row, and returns null when none exists.
        /// </summary>
        public static ScanDataRedirectDAL GetByCreditorNumber(string CreditorNumber, string AdministratieCode)
        {
            ScanDataRedirectDAL scandataredirect = new ScanDataRedirectDAL();

            using (var context = DAL.DatabaseDAL.Context)
            {
                try
                {
                    scandataredirect = context.GetTable<ScanDataRedirect>().Where(data => data.CreditorNumber == (CreditorNumber)).Where(data => data.AdministratieCode == AdministratieCode).Select(x => new ScanDataRedirectDAL()
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        InvoiceNumberStyle = x.InvoiceNumberStyle,
                        NewExternalCustomerID = x.NewExternalCustomerID,
                        NewVAT = x.NewVAT,
                        OldExternalCustomerID = x.OldExternalCustomerID,
                        OldVAT = x.OldVAT,
                        CustomPaymentConditionType = x.CustomPaymentConditionType ?? 0,
                    }).FirstOrDefault();
                }
                catch {
                    throw;
                }
            }
            return scandataredirect;
        }
        /// <summary>
        /// The key comes from the parameters, not from dataredirect, whose ID, CreditorNumber and
        /// AdministratieCode are not read. A text field that is null, empty or whitespace leaves
        /// the stored value as it is on update and the column unset on insert, so no field can be
        /// cleared this way.
        /// </summary>
        public static void SaveRedirect(ScanDataRedirectDAL dataredirect, string CreditorNumber, string AdministratieCode)
        {
            using (var context = DAL.DatabaseDAL.Context)
            {
                var datachange = context.GetTable<ScanDataRedirect>().Where(change => change.CreditorNumber == CreditorNumber && change.AdministratieCode == AdministratieCode).FirstOrDefault();

                if (datachange != null)
                {
                    datachange.AdministratieCode = AdministratieCode;
                    datachange.CreditorNumber = CreditorNumber;
                    if (!string.IsNullOrWhiteSpace(dataredirect.InvoiceNumberStyle))
                    {
                        datachange.InvoiceNumberStyle = dataredirect.InvoiceNumberStyle;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.NewExternalCustomerID))
                    {
                        datachange.NewExternalCustomerID = dataredirect.NewExternalCustomerID;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.NewVAT))
                    {
                        datachange.NewVAT = dataredirect.NewVAT;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.OldExternalCustomerID))
                    {
                        datachange.OldExternalCustomerID = dataredirect.OldExternalCustomerID;
                    }
                    // On update, an OldVAT equal to NewVAT is not written; for example, Old "X"
                    // and New "X" leave the stored OldVAT unchanged.
                    if ((!string.IsNullOrWhiteSpace(dataredirect.OldVAT)) && dataredirect.OldVAT != dataredirect.NewVAT)
                    {
                        datachange.OldVAT = dataredirect.OldVAT;
                    }
                    if (dataredirect.CustomPaymentConditionType != 0)
                    {
                        datachange.CustomPaymentConditionType = dataredirect.CustomPaymentConditionType;
                    }
                    // KeepChanges reloads the row from the database while keeping the values
                    // assigned above, and takes the database values as the originals for the
                    // concurrency check before SubmitChanges writes.
                    context.Refresh(System.Data.Linq.RefreshMode.KeepChanges, datachange);
                    context.SubmitChanges();
                }
                else
                {
                    var newScandataRedirect = new ScanDataRedirect();
                    newScandataRedirect.AdministratieCode = AdministratieCode;
                    newScandataRedirect.CreditorNumber = CreditorNumber;
                    if (!string.IsNullOrWhiteSpace(dataredirect.InvoiceNumberStyle))
                    {
                        newScandataRedirect.InvoiceNumberStyle = dataredirect.InvoiceNumberStyle;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.NewExternalCustomerID))
                    {
                        newScandataRedirect.NewExternalCustomerID = dataredirect.NewExternalCustomerID;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.NewVAT))
                    {
                        newScandataRedirect.NewVAT = dataredirect.NewVAT;

                        // Unlike the update path, an OldVAT equal to NewVAT is still stored on
                        // insert; this line writes that same value back into the caller's
                        // dataredirect.
                        if ((!string.IsNullOrWhiteSpace(dataredirect.OldVAT)) && dataredirect.OldVAT == dataredirect.NewVAT)
                        {
                            dataredirect.OldVAT = newScandataRedirect.NewVAT;
                        }
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.OldExternalCustomerID))
                    {
                        newScandataRedirect.OldExternalCustomerID = dataredirect.OldExternalCustomerID;
                    }
                    if (!string.IsNullOrWhiteSpace(dataredirect.OldVAT))
                    {
                        newScandataRedirect.OldVAT = dataredirect.OldVAT;
                    }

                    if (dataredirect.CustomPaymentConditionType != 0)
                    {
                        newScandataRedirect.CustomPaymentConditionType = dataredirect.CustomPaymentConditionType;
                    }
                    context.GetTable<ScanDataRedirect>().InsertOnSubmit(newScandataRedirect);
                    context.SubmitChanges();
                }
            }
        }
    }
}
