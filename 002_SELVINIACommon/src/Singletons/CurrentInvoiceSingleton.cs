/*
 * Instance returns one lazily created Invoice shared by all callers; the holder class has only a
 * private constructor.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class CurrentInvoiceSingleton
    {
        public static Invoice Instance { get { return lazy.Value; } }

        private CurrentInvoiceSingleton() { }

        private static readonly Lazy<Invoice> lazy = new Lazy<Invoice>(() => new Invoice());

    }
}
