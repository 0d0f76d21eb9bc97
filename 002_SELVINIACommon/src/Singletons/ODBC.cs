using System.Data.Odbc;

namespace SELVINIA.Common.Singletons
{
    /// <summary>
    /// The ODBC settings of the selected administration, held by ODBCSingleton: the connection
    /// string of the accounting package's database, an open connection the screens share, the
    /// second database of the PrideVik custom development, and whether the user has been told of
    /// connection errors.
    /// </summary>
    public class ODBC
    {
        public string ConnectionString { get; set; }
        public OdbcConnection KingODBCConnection { get; set; }
        public string PridevikCustomDevConnectionString { get; set; }
        public bool NotifiedOfErrors { get; set; }
    }
}
