/*
 * Instance returns one lazily created CustomDev shared by all callers; the holder class has only a
 * private constructor.
 */
using System;

namespace SELVINIA.Common.Singletons
{
    public sealed class CustomDevSingleton
    {
        public static CustomDev Instance { get { return lazy.Value; } }

        private CustomDevSingleton() { }

        private static readonly Lazy<CustomDev> lazy = new Lazy<CustomDev>(() => new CustomDev());
    }
}
