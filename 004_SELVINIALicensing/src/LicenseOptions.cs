using System;

namespace SELVINIA.Licensing
{
    /// <summary>
    /// The feature flags of a licence (the "f2ko" claim), one per flag of SELVINIALicense.
    /// </summary>
    [Flags]
    public enum LicenseOptions
    {
        SalesInvoicesLicense = 1,
        PaymentDiscountLicense = 2,
        GAccountLicense = 4,
        UBLInvoiceLicense = 8,
        InvoicePortalLicense = 16,
        WarehouseReceiptMatchingLicense = 32,
        LedgermatchingLicense = 64,
        EnterpriseLicense = 128,
        ProjectMutationsLicense = 256
    }
}
