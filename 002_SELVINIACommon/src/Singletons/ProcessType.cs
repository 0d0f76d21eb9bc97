/*
 * Keeps one lazily created instance holding a single ImportProcessType that callers share; it
 * starts at the enum's default value until a caller sets it.
 */
using System;
using SELVINIA.Enums;

namespace SELVINIA.Common.Singletons
{
    public sealed class ProcessType
    {
        public static ProcessType Instance { get { return lazy.Value; } }

        private ProcessType() { }

        private static readonly Lazy<ProcessType> lazy = new Lazy<ProcessType>(() => new ProcessType());

        #region instance fields

        public Enums.Enums.ImportProcessType ImportProcessType { get; set; }

        #endregion
    }
}
