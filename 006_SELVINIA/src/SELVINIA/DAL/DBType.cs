/*
 * Exposes one shared, lazily created DBType object whose read-only ConnectionType reports a
 * database type; callers reach it only through Instance, since the private constructor blocks
 * other instances.
 */
using SELVINIA.Enums;
using System;

namespace SELVINIA.DAL
{
    public sealed class DBType
    {
        #region Private fields

        private Enums.Enums.DatabaseType _connectiontype;

        #endregion Private fields

        #region Private Constructor to Support Lazy Binding

        private DBType()
        { }

        #endregion Private Constructor to Support Lazy Binding

        #region Public static instance

        public static DBType Instance
        {
            get
            {
                return lazy.Value;
            }
        }

        /// <summary>
        /// Lazy&lt;T&gt; is thread-safe by default, so concurrent first reads of Instance still
        /// create exactly one object.
        /// </summary>
        private static readonly Lazy<DBType> lazy = new Lazy<DBType>(() => new DBType());

        public Enums.Enums.DatabaseType ConnectionType
        {
            get
            {
                return _connectiontype;
            }
        }

        #endregion Public static instance
    }
}
