/*
 * Tests how DatabaseDAL creates and upgrades the database when TestDatabase.Use opens a folder.
 * Query and Execute run raw SQL over DatabaseDAL.ConnectionString, so the tests can inspect or
 * alter the schema outside the data layer. A first start in an empty folder creates
 * Factuur2King.sdf with every listed table and returns a message. A second start on the same
 * folder returns an empty string. A database with a lowered DBVersion, a dropped table and dropped
 * columns is brought back to version 333 on its next start.
 */
using System.Data;
using System.Data.SqlServerCe;
using System.IO;
using System.Linq;
using SELVINIA.DAL;
using Xunit;

namespace SELVINIA.Tests.DataLayer
{
    public class DatabaseDALTests
    {
        private static DataTable Query(string sql)
        {
            var table = new DataTable();
            // Fill opens and closes the connection itself, so the connection is never opened here.
            new SqlCeDataAdapter(sql, new SqlCeConnection(DatabaseDAL.ConnectionString)).Fill(table);
            return table;
        }

        private static void Execute(string sql)
        {
            // The using block closes the connection after the single command.
            using (var connection = new SqlCeConnection(DatabaseDAL.ConnectionString))
            {
                connection.Open();
                new SqlCeCommand(sql, connection).ExecuteNonQuery();
            }
        }

        [Fact]
        public void FirstStartCreatesEveryTableAtTheCurrentVersion()
        {
            string folder = TestDatabase.NewFolder();

            string message = TestDatabase.Use(folder);

            Assert.StartsWith("Database aangemaakt in ", message);
            Assert.True(File.Exists(Path.Combine(folder, "Factuur2King.sdf")));
            Assert.Equal(333, DatabaseDAL.Version);
            var tables = Query("SELECT name FROM sqlite_master WHERE type = 'table'").Rows.Cast<DataRow>().Select(r => (string)r[0]).ToList();
            foreach (var table in new[] { "BatchScannedInvoices", "KingConfig", "ScanDataRedirect", "SplitInvoiceTotals", "Users", "UserAccess",
                                          "WorkflowRules", "Approvers", "ApproverGroups", "ApproverGroupMatch", "ApproverRuleMatch", "ApproveInvoices",
                                          "Keyword", "SplitRowConfig", "ProcessedWarehouseReceipts" })
                Assert.Contains(table, tables);
            // Opening the same folder again returns an empty string, because the database file
            // already exists.
            Assert.Equal("", TestDatabase.Use(folder));
        }

        [Fact]
        public void AnOlderDatabaseGetsItsMissingTablesAndColumns()
        {
            string folder = TestDatabase.NewFolder();
            TestDatabase.Use(folder);
            Execute("DROP TABLE ApproverGroups");
            Execute("ALTER TABLE KingConfig DROP COLUMN AnonimizeLogging");
            Execute("ALTER TABLE SplitInvoiceTotals DROP COLUMN ProjectMutationNumber");
            // Version is read from KingConfig.DBVersion, so setting it to 320 is what makes the
            // next start treat the file as older.
            Execute("UPDATE KingConfig SET DBVersion = 320");
            Assert.Equal(320, DatabaseDAL.Version);

            Assert.Equal("", TestDatabase.Use(folder));

            Assert.Equal(333, DatabaseDAL.Version);
            Assert.Equal(1, System.Convert.ToInt32(Query("SELECT COUNT(*) FROM sqlite_master WHERE name = 'ApproverGroups'").Rows[0][0]));
            // The restored column reads false on the existing KingConfig row.
            Assert.False(System.Convert.ToBoolean(Query("SELECT AnonimizeLogging FROM KingConfig").Rows[0][0]));
            // The dropped column is present again after the upgrade.
            Assert.True(Query("SELECT * FROM SplitInvoiceTotals").Columns.Contains("ProjectMutationNumber"));
        }
    }
}
