/*
 * Keeps one lazily created instance through which callers share project data: a split invoice ID
 * plus project, subproject, tariff, description and category strings, all at their defaults (0 or
 * null) until set.
 */
using System;

namespace SELVINIA.Common.Singletons
{
    public sealed class ProcessProject
    {
        public static ProcessProject Instance { get { return lazy.Value; } }

        private ProcessProject() { }

        private static readonly Lazy<ProcessProject> lazy = new Lazy<ProcessProject>(() => new ProcessProject());

        #region instance fields
        public Int64 SplitInvoiceID { get; set; }

        public string ProjectCode { get; set; }

        public string SubProjectCode { get; set; }

        public string ProjectTariffCode { get; set; }

        public string ProjectDescription { get; set; }

        public string ProjectCategories { get; set; }

        #endregion
    }
}
