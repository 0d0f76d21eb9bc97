/*
 * Carries a KingConfigID and five integer values named by its properties; it holds data only and
 * runs no queries.
 */
using System.Data.Linq;
using SQL;
using SELVINIA.Enums;

namespace SELVINIA.DAL
{
    public class ToProcessCountDAL
    {
        public long KingConfigID { get; set; }
        public int Invoices { get; set; }
        public int Salesinvoices { get; set; }
        public int UBLInvoices { get; set; }
        public int UBLSalesInvoices { get; set; }
        public int ZENNEDEXInvoices { get; set; }
    }
}
