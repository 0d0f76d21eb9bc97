using System;
using System.IO;
using SELVINIA.DAL;
using SELVINIA.Enums;
using Xunit;

// The program keeps its database settings in statics (DatabaseDAL, singletons), so tests run one
// at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SELVINIA.Tests
{
    /// <summary>
    /// Points the data layer at a new application database in a folder of its own, as the program
    /// does at start: a SQL CE file through the SqlServerCe stand-in.
    /// </summary>
    public static class TestDatabase
    {
        public static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "f2k-tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        public static string Use(string folder)
        {
            DatabaseDAL.DBType = Enums.Enums.DatabaseType.SQLCeCompact;
            DatabaseDAL.ConnectionString = "Data Source=" + Path.Combine(folder, "Factuur2King.sdf");
            return DatabaseDAL.CheckDBExistOrCreate();
        }

        public static void Create()
        {
            Use(NewFolder());
        }
    }
}

namespace SELVINIA.Tests
{
    using System.Data.Odbc;
    using SELVINIA.Common.Singletons;

    /// <summary>
    /// The King ERP database stand-in (stubs/KingDatabase, started by .ci/run): sets the ODBC
    /// connection string as the program builds it for an administration, and fills its tables.
    /// KINGDB_ADMIN names another instance's DSN.
    /// </summary>
    public static class KingTestDatabase
    {
        public static readonly string Admin = Environment.GetEnvironmentVariable("KINGDB_ADMIN") ?? "TEST";

        public static readonly string ConnectionString =
            $"Dsn=KingDataDigger_{Admin};uid=dba;databasename={Admin};servername=127.0.0.1;connectionname=KingDataDigger_{Admin};integrated=NO;debug=NO;encryption=NONE;disablemultirowfetch=NO;compress=NO;description=KingDataDigger_{Admin};isolationlevel=0;";

        /// <summary>
        /// Empties every table and points the program at the stand-in.
        /// </summary>
        public static void Use()
        {
            ODBCSingleton.Instance.ConnectionString = ConnectionString;
            var tables = new System.Collections.Generic.List<string>();
            using (var connection = new OdbcConnection(ConnectionString))
            {
                connection.Open();
                using (var reader = new OdbcCommand("SELECT table_name FROM information_schema.tables WHERE table_schema = 'kingsystem' AND table_type = 'BASE TABLE'", connection).ExecuteReader())
                    while (reader.Read())
                        tables.Add(reader.GetString(0));
                foreach (var table in tables)
                    new OdbcCommand("DELETE FROM KingSystem." + table, connection).ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Runs one statement with ? parameters.
        /// </summary>
        public static void Execute(string sql, params object[] values)
        {
            using (var connection = new OdbcConnection(ConnectionString))
            {
                connection.Open();
                var command = new OdbcCommand(sql, connection);
                foreach (var value in values)
                    command.Parameters.AddWithValue("?", value ?? DBNull.Value);
                command.ExecuteNonQuery();
            }
        }
    }
}
