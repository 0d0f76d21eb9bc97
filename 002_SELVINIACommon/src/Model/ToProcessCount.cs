/*
 * Plain data holder pairing a KingConfigID with five integer counters named after invoice kinds;
 * it has no logic.
 */
using System;

namespace SELVINIA.Common.Model
{
    public class ToProcessCount
    {
        public Int64 KingConfigID { get; set; }


        public int Invoices { get; set; }
        public int Salesinvoices { get; set; }

        public int UBLInvoices { get; set; }
        public int UBLSalesInvoices { get; set; }

        public int ZENNEDEXInvoices { get; set; }
    }
}
