/*
 * Keeps one lazily created instance through which callers share a collection of KingConfig objects
 * (admincollection) and one selected KingConfig (selectedadmin); both are null until set.
 */
using System;
using SELVINIA.Common.Model;
using SELVINIA.DAL;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Singletons
{
    public sealed class LoadWorkflow
    {
        public static LoadWorkflow Instance { get { return lazy.Value; } }

        private LoadWorkflow() { }

        private static readonly Lazy<LoadWorkflow> lazy = new Lazy<LoadWorkflow>(() => new LoadWorkflow());

        #region instance fields

        public FullyObservableCollection<KingConfig> admincollection { get; set; }

        public KingConfig selectedadmin { get; set; }

        #endregion
    }
}
