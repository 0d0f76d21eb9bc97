/*
 * Keeps one lazily created instance through which callers share setup values: a creditor number
 * and name, an ImportProcessType, an AdministratieCode and a predefined filter string. All stay at
 * their defaults until assigned.
 */
using System;
using SELVINIA.Helpers;
using SELVINIA.Enums;

namespace SELVINIA.Common.Singletons
{
    public sealed class SetupKeyword
    {
        public static SetupKeyword Instance { get { return lazy.Value; } }

        private SetupKeyword() { }

        private static readonly Lazy<SetupKeyword> lazy = new Lazy<SetupKeyword>(() => new SetupKeyword());

        #region instance fields
        public string CreditorNumber { get; set; }

        public string CreditorName { get; set; }

        public  Enums.Enums.ImportProcessType ProcessType { get; set; }

        public string AdministratieCode { get; set; }

        public string PredefinedFilter { get; set; }

        #endregion
    }
}
