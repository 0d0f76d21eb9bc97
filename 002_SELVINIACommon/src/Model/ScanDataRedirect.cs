/*
 * Turns redirect records from SELVINIA.DAL.ScanDataRedirectDAL into plain ScanDataRedirect
 * objects. Each of the three static lookups passes its arguments unchanged to the data layer,
 * copies every field one for one and casts the stored payment-condition value to the
 * DalvotorPaymentConditionType enum. The list lookup yields one entry per returned record, while
 * the single lookups return a fresh, empty object instead of null when nothing matches. Any
 * exception from the data layer is rethrown unchanged.
 */
using SELVINIA.Enums;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.Common.Model
{
    public class ScanDataRedirect
    {
        
        #region properties

        public Int64 ID { get; set; }
        public string CreditorNumber { get; set; }
        public string OldVAT { get; set; }
        public string NewVAT { get; set; }
        public string InvoiceNumberStyle { get; set; }
        public string OldExternalCustomerID { get; set; }
        public string NewExternalCustomerID { get; set; }
        public string AdministratieCode { get; set; }
        /// <summary>
        /// Filled by an explicit cast from the stored value, which does no range check, so a value
        /// without a named enum member passes through.
        /// </summary>
        public PaymentConditionDalvotor.DalvotorPaymentConditionType CustomPaymentConditionType { get; set; }

        #endregion
        #region staticMethods

        /// <summary>
        /// Both arguments go straight to the data layer, which decides which records match; this
        /// method only maps the results.
        /// </summary>
        public static List<ScanDataRedirect> GetMissingVATIfRegExDidNotFind(string OwnVatID, string AdministratieCode)
        {
            List<ScanDataRedirect> lstRedirect = new List<ScanDataRedirect>();
            try
            {
                lstRedirect = SELVINIA.DAL.ScanDataRedirectDAL.GetMissingVATIfRegExDidNotFind(OwnVatID,AdministratieCode)
                    .Select(redirect => redirect)
                    .Select(x => new ScanDataRedirect
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        InvoiceNumberStyle = x.InvoiceNumberStyle,
                        NewExternalCustomerID = x.NewExternalCustomerID,
                        NewVAT = x.NewVAT,
                        OldExternalCustomerID = x.OldExternalCustomerID,
                        OldVAT = x.OldVAT,
                        CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                    }).ToList();
            }
            catch (Exception)
            {
                // The bare throw rethrows the same exception with its stack trace, so on failure
                // the empty list created above is never returned.
                throw;	
            }
            return lstRedirect;
        }
        public static ScanDataRedirect CheckVATRedirect(string OldVAT, string AdministratieCode)
        {
            // On a miss the caller receives this object with ID 0 and all strings null, so a hit
            // must be told apart by checking ID or a field, not null.
            ScanDataRedirect r = new ScanDataRedirect();
            try
            {
                var x = SELVINIA.DAL.ScanDataRedirectDAL.CheckVATRedirect(OldVAT, AdministratieCode);
                if (x != null)
                {
                    r.ID = x.ID;
                    r.AdministratieCode = x.AdministratieCode;
                    r.CreditorNumber = x.CreditorNumber;
                    r.InvoiceNumberStyle = x.InvoiceNumberStyle;
                    r.NewExternalCustomerID = x.NewExternalCustomerID;
                    r.NewVAT = x.NewVAT;
                    r.OldExternalCustomerID = x.OldExternalCustomerID;
                    r.OldVAT = x.OldVAT;
                    r.CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType;
                }
            }
            catch (Exception)
            {
                throw;
            }
            return r;
        }
        /// <summary>
        /// The lookup is by creditor number within one administration code, and a miss returns an
        /// empty object exactly as CheckVATRedirect does.
        /// </summary>
        public static ScanDataRedirect CheckExternalIDRedirect(string CreditorNumber, string AdministratieCode)
        {
            ScanDataRedirect r = new ScanDataRedirect();
            try
            {
                var x = SELVINIA.DAL.ScanDataRedirectDAL.GetByCreditorNumber(CreditorNumber, AdministratieCode);
                if (x != null)
                {
                    r.ID = x.ID;
                    r.AdministratieCode = x.AdministratieCode;
                    r.CreditorNumber = x.CreditorNumber;
                    r.InvoiceNumberStyle = x.InvoiceNumberStyle;
                    r.NewExternalCustomerID = x.NewExternalCustomerID;
                    r.NewVAT = x.NewVAT;
                    r.OldExternalCustomerID = x.OldExternalCustomerID;
                    r.OldVAT = x.OldVAT;
                    r.CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType;
                }
            }
            catch (Exception)
            {
                throw;
            }
            return r;
        }

        #endregion
    }
}
