/*
 * Keeps one lazily created instance exposing three public boolean fields as shared validation
 * switches; they start as false and callers set and read them directly.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class ConfigValidation
    {
        public static ConfigValidation Instance { get { return lazy.Value; } }

        private ConfigValidation() { }

        private static readonly Lazy<ConfigValidation> lazy = new Lazy<ConfigValidation>(() => new ConfigValidation());

        #region instance fields

        public bool ProcessGAccount;
        public bool AllowBlockInvoices;
        public bool ProcessUBLInvoices;

        #endregion
    }
}
