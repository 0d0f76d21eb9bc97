/*
 * Instance returns one lazily created ODBC object shared by all callers; the holder class has only
 * a private constructor.
 */
using System;
using SELVINIA.DAL;
using System.Data.Odbc;
using System.Data.SqlClient;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Singletons
{
    public sealed class ODBCSingleton
    {
        public static ODBC Instance { get { return lazy.Value; } }

        private ODBCSingleton() { }

        private static readonly Lazy<ODBC> lazy = new Lazy<ODBC>(() => new ODBC());
    }
}
