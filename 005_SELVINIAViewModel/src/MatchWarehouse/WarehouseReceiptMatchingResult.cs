using System;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;

namespace SELVINIA.MatchWarehouse
{
    /// <summary>
    /// What the matching screen hands back to the invoice screen: the split rows of the match. The
    /// invoice screen clears it before it opens the matching screen and reads it when that closes.
    /// </summary>
    public sealed class WarehouseReceiptMatchingResult
    {
        public static WarehouseReceiptMatchingResult Instance { get { return lazy.Value; } }

        private WarehouseReceiptMatchingResult() { }

        private static readonly Lazy<WarehouseReceiptMatchingResult> lazy = new Lazy<WarehouseReceiptMatchingResult>(() => new WarehouseReceiptMatchingResult());

        public FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection { get; } = new FullyObservableCollection<SplitInvoiceRow>();
    }
}
