/*
 * Keeps one lazily created instance holding state that callers share. It holds the active
 * KingConfig and a collection of them, an invoice collection, an import process type, the user's
 * rights for the configuration, correction and approver-editing flags, an invoice ID to show and
 * an invoice to delete. Every property stays at its default (null, false or 0) until a caller sets
 * it.
 */
using System;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using SELVINIA.Enums;

namespace SELVINIA.Common.Singletons
{
    public sealed class ExportToKingConfig
    {
        public static ExportToKingConfig Instance { get { return lazy.Value; } }

        private ExportToKingConfig() { }

        private static readonly Lazy<ExportToKingConfig> lazy = new Lazy<ExportToKingConfig>(() => new ExportToKingConfig());

        #region instance fields

        public KingConfig KingConfiguration { get; set; }

        public FullyObservableCollection<Invoice> InvoiceCollection { get; set; }

        public Enums.Enums.ImportProcessType ImportProcessType { get; set; }

        public KingConfigUserRight UserConfigRights { get; set; }

        public bool InvoiceCorrection { get; set; }

        public bool ApproverEditing { get; set; }

        public FullyObservableCollection<KingConfig> KingConfigCollection { get; set; }

        public long ShowInvoiceID { get; set; }

        public Invoice DeleteThisInvoice { get; set; }
        #endregion
    }
}
