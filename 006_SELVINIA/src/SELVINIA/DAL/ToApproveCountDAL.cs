/*
 * Carries a KingConfigID and an integer ToApproveInvoices value; no logic.
 */
using System.Data.Linq;
using SQL;

namespace SELVINIA.DAL
{
    public class ToApproveCountDAL
    {
            public long KingConfigID { get; set; }
            public int ToApproveInvoices { get; set; }


    }
}
