/*
 * Wraps a list of portal invoices so they travel as one object.
 */
using System.Collections.Generic;

namespace PortalModel
{
    public class Invoices
    {
        public List<PortalInvoice> InvoiceList { get; set; }
    }
}
