/*
 * Keeps one lazily created instance, reached through Instance, that holds shared navigation state:
 * a target view name and a KingConfigID that any caller can set and read.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class ConfigNavigation
    {
        public static ConfigNavigation Instance { get { return lazy.Value; } }

        private ConfigNavigation() { }

        private static readonly Lazy<ConfigNavigation> lazy = new Lazy<ConfigNavigation>(() => new ConfigNavigation());

        #region instance fields

        public string NavigateToView { get; set; }

        public int KingConfigID { get; set; }

        #endregion
    }
}
