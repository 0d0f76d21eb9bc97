using System.Linq;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;

namespace SELVINIA.MatchWarehouse
{
    /// <summary>
    /// The working side of the warehouse receipt matching screen (the program has a class of the
    /// same name of its own, for matching a UBL invoice with receipts).
    /// </summary>
    public static class MatchWarehouseReceipt
    {
        /// <summary>
        /// Rebuilds the working collection in place, so the grid bound to it stays bound: the rows
        /// of the receipts chosen with WorkWithThisReceipt, in the order of the results. A screen
        /// that may not change the match (enabled false) shows the receipts booked with the invoice,
        /// so it works with all of them. The "-1" row of GEENMATCH is only there to be chosen and is
        /// never a working row.
        /// </summary>
        public static void ManageCollections(ref FullyObservableCollection<WarehouseReceiptResult> results,
                                             ref FullyObservableCollection<WarehouseReceipt> working, bool enabled)
        {
            working.Clear();
            foreach (var result in results.Where(x => x.WorkWithThisReceipt || !enabled))
            {
                foreach (var row in result.WarehouseReceipt.Where(x => x.RowNumber != "-1"))
                {
                    working.Add(row);
                }
            }
        }
    }
}
