/*
 * Declares invoice operations: getting invoice lines for a PDF location and creating a temporary
 * invoice.
 */
using SELVINIA.Common.Model;
using System;

namespace SELVINIA.ViewModel
{
    public interface IInvoiceService
    {
        string[] GetInvoiceLines(string[] SplitInvoiceLines, string PDFLocation);
        Invoice CreateTempInvoice(Boolean SavedRows, Invoice invoice);
    }
}
