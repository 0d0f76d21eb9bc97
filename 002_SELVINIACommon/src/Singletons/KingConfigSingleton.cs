/*
 * Instance returns one lazily created KingConfig shared by all callers; the holder class has only
 * a private constructor.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class KingConfigSingleton
    {
        public static KingConfig Instance { get { return lazy.Value; } }

        private KingConfigSingleton() { }

        private static readonly Lazy<KingConfig> lazy = new Lazy<KingConfig>(() => new KingConfig());

    }
}
