using System.Data.Odbc;

namespace SELVINIA.Common.Singletons
{
    /// <summary>
    /// An ODBC data source of an administration. ODBCSingleton holds the one in use: its
    /// connection string, an open connection the screens share, the second database of the
    /// PrideVik custom development, and whether the user has been told of connection errors. The
    /// configuration screens list one per data source, with the configuration it belongs to.
    /// </summary>
    public class ODBC
    {
        public string ConnectionString { get; set; }
        public OdbcConnection KingODBCConnection { get; set; }
        public string PridevikCustomDevConnectionString { get; set; }
        public bool NotifiedOfErrors { get; set; }
        public string AdminName { get; set; }
        public long ConfigurationID { get; set; }
        public bool IsActivated { get; set; }
        public bool IsEnabled { get; set; }
        public bool? useCustomConfiguration { get; set; }
    }
}
