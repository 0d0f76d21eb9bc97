/*
 * Keeps one lazily created instance with nine public boolean license flags. Each flag is false
 * when the instance is built, and callers switch the flags on and read them directly through
 * Instance.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class SELVINIALicense
    {
        public static SELVINIALicense Instance { get { return lazy.Value; } }
        public Boolean SalesInvoicesLicense = false;
        public Boolean PaymentDiscountLicense = false;
        public Boolean GAccountLicense = false;
        public Boolean UBLInvoiceLicense = false;
        public Boolean InvoicePortalLicense = false;
        public Boolean WarehouseReceiptMatchingLicense = false;
        public Boolean LedgermatchingLicense = false;
        public Boolean EnterpriseLicense = false;
        public Boolean ProjectMutationsLicense = false;

        private SELVINIALicense() { }

        private static readonly Lazy<SELVINIALicense> lazy = new Lazy<SELVINIALicense>(() => new SELVINIALicense());

    }
}
