/*
 * Creates and upgrades the application database on either SQL Server Compact or SQL Server, as
 * chosen by the static DBType and ConnectionString, which every member reads as shared state; both
 * must be set before any other member is used. CheckDBExistOrCreate is the entry point: it creates
 * the database file or catalog if needed and runs the embedded createdb script split at GO, or,
 * for an existing database, reads Version from KingConfig and calls UpdateOldDatabaseTables. That
 * upgrade walks a fixed, ordered list of column, table and index steps that each check or tolerate
 * what is already there, then writes 333 into DBVersion. Every helper opens and closes its own
 * connection.
 */
namespace SELVINIA.DAL
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.Linq;
    using System.Data.SqlClient;
    using System.Data.SqlServerCe;
    using System.Linq;
    using System.Threading.Tasks;
    using Enums = SELVINIA.Enums.Enums;
    using System.IO;
    using SELVINIA.Helpers;

    public class DatabaseDAL
    {
        /// <summary>
        /// Static, so one value serves the whole process; every helper builds a new connection from
        /// it, so changing it redirects all later calls.
        /// </summary>
        static string _ConnectionString;
        /// <summary>
        /// Selects the engine branch in every method; a value matching neither engine makes most
        /// methods do nothing, return false or report an unknown type.
        /// </summary>
        static Enums.DatabaseType _DBType;
        public static string ConnectionString
        {
            get
            {
                return _ConnectionString;
            }
            set
            {
                _ConnectionString = value;
            }
        }

        public static Enums.DatabaseType DBType
        {
            get
            {
                return _DBType;
            }
            set
            {
                _DBType = value;
            }
        }
        
        /// <summary>
        /// Each read builds a new DataContext over a new, unopened connection, so no tracked state
        /// carries over between reads. When DBType matches neither engine, the connection passed in
        /// stays null.
        /// </summary>
        public static DataContext Context
        {
            get
            {
                IDbConnection connection = null;
                if (DBType == Enums.DatabaseType.SQLCeCompact)
                {
                    connection = new SqlCeConnection(ConnectionString);
                }
                else if (DBType == Enums.DatabaseType.SQLServer)
                {
                    connection = new SqlConnection(ConnectionString);
                }
                return new DataContext(connection);
            }
        }

        /// <summary>
        /// Reads DBVersion from the KingConfig row whose isDefault is true. No such row or a NULL
        /// DBVersion gives 0 through the null-coalescing operator. More than one default row makes
        /// SingleOrDefault throw, which the catch also turns into 0. A table without the isDefault
        /// or DBVersion column makes the query fail, so an older database also reports 0. Example:
        /// one default row with DBVersion 333 returns 333, and UpdateOldDatabaseTables then skips
        /// its whole body.
        /// </summary>
        public static int Version
        {
            get
            {
                int version;
                try
                {
                    // The lambdas are translated to SQL by LINQ to SQL, so only one row's version
                    // value crosses the connection rather than the whole table.
                    version = Context.GetTable<SQL.KingConfig>().Where(config => config.isDefault == true).Select(config => config.DBVersion).SingleOrDefault() ?? 0;
                }
                catch (Exception ex)
                {
                    // Every failure collapses to 0, the lowest version, so callers treat the
                    // database as needing every upgrade step.
                    version = 0;
                }

                return version;
            }
        }

        /// <summary>
        /// Returns a string rather than throwing for the cases it catches. An empty string means
        /// nothing new to report: an existing Compact file that was upgraded, or a SQL Server
        /// database whose tables were already present. A text naming the location means the
        /// database or its tables were just created. Any other text is a Dutch error message ending
        /// in the exception's message. On Compact, only a SqlCeException is caught at the outer
        /// level, so other exception types raised while running the script leave this method.
        /// </summary>
        public static string CheckDBExistOrCreate()
        {
            if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                try
                {
                // This connection is not opened until the final open check. Its Database property
                // is treated as the path of the database file.
                using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
                {
                    //when no database file is found, create it
                    if (!File.Exists(con.Database))
                    {
                        // SqlCeEngine.CreateDatabase writes a new, empty database file at the
                        // location in the connection string. If it fails, the method returns early
                        // and the creation script is not run.
                        using (SqlCeEngine en = new SqlCeEngine(ConnectionString))
                        {
                            try
                            {
                                en.CreateDatabase();
                            }
                            catch (Exception ex)
                            {
                                return ("Het aanmaken van de PDF scan database is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                            }
                        }
                        // The script runs on a second connection so that the outer connection
                        // stays closed until the final open check.
                        using (SqlCeConnection con2 = new SqlCeConnection(ConnectionString))
                        {
                            // split sql script at GO and execute them all seperatly
                            string[] SQLVariables = SELVINIA.DAL.Properties.Resources.createdb.Split(new string[] { "GO" }, StringSplitOptions.RemoveEmptyEntries);
                            // The script is split on every occurrence of the uppercase text GO,
                            // not only where GO stands alone on a line, and RemoveEmptyEntries
                            // drops empty pieces such as one after a trailing GO. Example: "CREATE
                            // TABLE A (...)\nGO\nCREATE TABLE B (...)\nGO" yields two chunks. One
                            // command object runs the chunks in script order, so later chunks can
                            // rely on tables made by earlier ones. A failing chunk throws, and the
                            // chunks before it stay applied.
                            using (SqlCeCommand cmd = new SqlCeCommand())
                            {
                                cmd.Connection = con2;
                                con2.Open();
                                foreach (string query in SQLVariables)
                                {
                                    cmd.CommandText = query;
                                    cmd.ExecuteNonQuery();
                                }
                            }
                        }
                    }
                    else
                    {
                        // An existing file skips creation and goes straight to the upgrade.
                        // Returning here also skips the open check below, which only runs for a
                        // file created in this call.
                        try
                        {
                            UpdateOldDatabaseTables(Version);
                            return "";
                        }
                        catch (Exception ex)
                        {
                            return ("Het bijwerken van de database tabellen is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                        }
                    }

                    try
                    {
                        // Opening the new file checks that it is usable before success is
                        // reported.
                        con.Open();
                    }
                    catch (Exception ex)
                    {
                        return ("Het openen van de PDF scan database is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                    }
                }
                // Derives the folder for the message by stripping "Data Source=" and either of the
                // two file names from the connection string. Example: "Data
                // Source=C:\Data\Factuur2King.sdf" becomes "C:\Data". Any other keys in the
                // connection string stay in the text.
                return "Database aangemaakt in " + ConnectionString.Replace("Data Source=", "").Replace("\\Factuur2King.sdf", "").Replace("\\Factuur2KingMU.sdf", "");
                }
                catch (SqlCeException ex)
                {
                    return ("Het aanmaken van de PDF scan database is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                // Becomes true only when the creation script ran in this call. It picks between
                // the empty result and the installed message at the end.
                bool Installed = false;
                try
                {
                    using (SqlConnection con = new SqlConnection(ConnectionString))
                    {
                        try
                        {
                            try
                            {
                                // Existence is checked against sys.databases through a second
                                // connection to master. The target catalog may not exist yet, so a
                                // connection naming it could not be opened.
                                string cmdText = "SELECT database_id FROM sys.databases WHERE Name = @name";
                                // SqlConnectionStringBuilder copies every setting and replaces
                                // only the initial catalog, so the server and credentials match
                                // the main connection.
                                using (SqlConnection master = new SqlConnection(new SqlConnectionStringBuilder(ConnectionString) { InitialCatalog = "master" }.ConnectionString))
                                {
                                    SqlCommand cmd = new SqlCommand(cmdText, master);
                                    cmd.Parameters.AddWithValue("@name", con.Database);
                                    master.Open();
                                    // ExecuteScalar returns null when no row matches, and
                                    // Convert.ToInt32(null) gives 0. A missing database therefore
                                    // fails the greater-than-zero test and gets created.
                                    if (!(Convert.ToInt32(cmd.ExecuteScalar()) > 0))
                                    {
                                        // The name cannot be passed as a parameter in CREATE
                                        // DATABASE, so it is wrapped in brackets with any closing
                                        // bracket doubled. Example: a]b becomes [a]]b].
                                        cmdText = "CREATE DATABASE [" + con.Database.Replace("]", "]]") + "]";
                                        cmd = new SqlCommand(cmdText, master);
                                        // ExecuteScalar is used only to run the statement; a DDL
                                        // statement returns no result.
                                        cmd.ExecuteScalar();
                                        System.Console.WriteLine(string.Format("De database {0} is aangemaakt", con.Database));
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                return ("Het controleren en/of aanmaken van de database is mislukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                            }
                            finally
                            {
                                // con has not been opened in this block, so closing it here only
                                // guarantees a closed state before the table check opens it.
                                con.Close();
                            }

                            //check if there is a table, since we install tables sometimes later then installing the database
                            try
                            {
                                // BatchScannedInvoices serves as the marker that the creation
                                // script has run. The query returns the text 'true' or 'false',
                                // which Convert.ToBoolean parses. Example: 'false' triggers the
                                // table install.
                                string cmdText = "IF OBJECT_ID('BatchScannedInvoices', 'U') IS NOT NULL SELECT 'true' ELSE SELECT 'false'";
                                SqlCommand cmd = new SqlCommand(cmdText, con);
                                cmd.CommandType = CommandType.Text;
                                
                                bool exists;
                                con.Open();
                                exists = Convert.ToBoolean(cmd.ExecuteScalar());
                                if (!exists)
                                {
                                    string[] SQLVariables;
                                    // The script runs on its own connection while con stays open
                                    // for the surrounding check.
                                    using (SqlConnection con2 = new SqlConnection(ConnectionString))
                                    {
                                        #region install SQL tables
                                        try
                                        {
                                            // split sql script at GO and execute them all seperatly
                                            SQLVariables = SELVINIA.DAL.Properties.Resources.createdb.Split(new string[] { "GO" }, StringSplitOptions.RemoveEmptyEntries);
                                            // Follows the same GO splitting and in-order execution
                                            // as the Compact branch. A failure leaves the chunks
                                            // that already ran in place and returns the error text
                                            // before Installed is set.
                                            SqlCommand cmd2 = new SqlCommand();
                                            cmd2.Connection = con2;
                                            con2.Open();
                                            foreach (string query in SQLVariables)
                                            {
                                                cmd2.CommandText = query;
                                                cmd2.ExecuteNonQuery();
                                            }
                                            // Set only after every chunk has succeeded, so a
                                            // partial install never produces the installed
                                            // message.
                                            Installed = true;
                                        }
                                        catch (Exception ex)
                                        {
                                            return ("Het controleren en/of aanmaken van de database tabellen is mislukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                                        }
                                        #endregion
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                return ("Het controleren en/of aanmaken van de database tabellen is mislukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                            }
                            finally
                            {
                                // Closed before the upgrade, which opens its own connections for
                                // each step.
                                con.Close();
                            }

                            #region update the oldtables
                            //probeer aanpassingen in database toe te voegen
                            try
                            {
                                // Runs after a fresh install as well. Whether it does any work
                                // then depends on the DBVersion value that Version reads from the
                                // newly created tables. Any exception from a step stops the
                                // remaining steps, and because DBVersion is written last, the next
                                // call repeats the whole list.
                                UpdateOldDatabaseTables(Version);
                            }
                            catch (Exception ex)
                            {
                                return ("Het bijwerken van de database tabellen is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                            }
                            
                            #endregion

                            // open database connection
                            try
                            {
                                // A final open confirms that the target database accepts
                                // connections after creation and upgrade.
                                con.Open();
                            }
                            catch (Exception ex)
                            {
                                return ("Het openen van de PDF scan database is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                            }

                            // Example: a fresh install of database Invoices on server SRV01
                            // reports both names, while a database whose tables were already
                            // present returns the empty string.
                            return (!Installed ? "" : string.Format("Database {0} geïnstalleerd op {1}", con.Database, con.DataSource));
                        }
                        finally
                        {
                            con.Close();
                        }
                    }
                }
                catch (SqlCeException ex)
                {
                    return ("Het aanmaken van de PDF scan database is niet gelukt, het systeem gaf de volgende foutmelding: " + Environment.NewLine + Environment.NewLine + ex.Message);
                }
            }
            else
            {
                // Returned when DBType matches neither engine; nothing is created.
                return "Onbekend database type om aan te maken";
            }
        }

        /// <summary>
        /// Creates the table when it is missing. It returns true if the
        /// table was already there or CreateTable succeeded. The name is matched against
        /// information_schema without a schema name, so a table of the same name in another schema
        /// also counts as existing.
        /// </summary>
        private static bool CreateTableIfMissing(string tablename)
        {
            if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
                {
                    // Both branches use the same information_schema count query with the table
                    // name bound as a parameter. For "UserAccess2", no table has that name, so the
                    // count is 0 and CreateTable runs its foreign-key-only statement against
                    // UserAccess.
                    con.Open();
                    string cmdText = "SELECT COUNT(*) FROM information_schema.tables WHERE table_name = @tablename";
                    SqlCeCommand cmd = new SqlCeCommand(cmdText, con);
                    cmd.Parameters.AddWithValue("@tablename", tablename);
                    int tableCount = Convert.ToInt32(cmd.ExecuteScalar());

                    // The OR short-circuits, so CreateTable is called only when the count is 0.
                    // Example: a count of 1 returns true without touching the database, while a
                    // count of 0 returns CreateTable's success flag.
                    return ((tableCount > 0 || CreateTable(tablename)));
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                using (SqlConnection con = new SqlConnection(ConnectionString))
                {
                    con.Open();
                    string cmdText = "SELECT COUNT(*) FROM information_schema.tables WHERE table_name = @tablename";

                    SqlCommand cmd = new SqlCommand(cmdText, con);
                    cmd.Parameters.AddWithValue("@tablename", tablename);
                    int tableCount = Convert.ToInt32(cmd.ExecuteScalar());

                    return ((tableCount > 0 || CreateTable(tablename)));
                }
            }
            else
                return false;
        }

        /// <summary>
        /// Maps a known name to up to four statements: create table, primary key, and up to two
        /// foreign keys. It runs the non-empty ones in that order on one connection and returns
        /// true if all of them succeed. An unknown name leaves all four empty and returns true
        /// without running anything. Any failure returns false, and there is no transaction, so
        /// statements that already ran, such as the CREATE TABLE, stay applied.
        /// </summary>
        private static bool CreateTable(string tablename)
        {
            // An empty string marks a statement that does not apply to the requested table and is
            // skipped.
            string QueryCreate = "", QueryPrimary = "", QueryForeignKey = "", QueryForeignKey2 = "";

            if (tablename == "Users")
            {
                QueryCreate = "CREATE TABLE [Users] ([ID] bigint IDENTITY (1,1) NOT NULL, [UserName] nvarchar(50) NOT NULL, [Password] nvarchar(50) NOT NULL, [Login] bit NOT NULL, [Admin] bit NOT NULL);";
                QueryPrimary = "ALTER TABLE [Users] ADD CONSTRAINT [PK_Users] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "UserAccess")
            {
                QueryCreate = "CREATE TABLE [UserAccess] ([ID] bigint IDENTITY (1,1) NOT NULL, [UserID] bigint NOT NULL, [KingConfigID] bigint NOT NULL, [AccessConfig] bit NULL, [ApproveConfig] bit NULL, [StartJob] bit NULL, [OwnInvoicesOnly] bit NULL, [DeleteInvoices] bit NULL, [CreateNewCreditor] bit NULL, [LastInvoiceID] bigint DEFAULT NULL NULL);";
                QueryPrimary = "ALTER TABLE [UserAccess] ADD CONSTRAINT [PK_UserAccess] PRIMARY KEY ([ID]);";
                // References Users, so Users must exist first; UpdateOldDatabaseTables requests
                // Users before UserAccess.
                QueryForeignKey = "ALTER TABLE [UserAccess] ADD CONSTRAINT [FK_UserAccess_UserID] FOREIGN KEY ([UserID]) REFERENCES [Users]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
            }
            else if (tablename == "WorkflowRules")
            {
                QueryCreate = "CREATE TABLE [WorkflowRules] ([ID] bigint IDENTITY (1,1) NOT NULL, [Active] bit DEFAULT 1 NOT NULL, [KingConfigID] bigint NOT NULL, [Name] nvarchar(200) NOT NULL, [PersonFilterCriteria] nvarchar(4000) NULL, [FilterCriteria] nvarchar(4000) NULL);";
                QueryPrimary = "ALTER TABLE [WorkflowRules] ADD CONSTRAINT [PK_WorkflowRules] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "Approvers")
            {
                QueryCreate = "CREATE TABLE [Approvers] ([ID] bigint IDENTITY (1,1) NOT NULL, [Name] nvarchar(100) NOT NULL, [Email] nvarchar(100) NOT NULL, [KingConfigID] bigint NOT NULL, [ApproverGroup] nvarchar(100) NOT NULL);";
                QueryPrimary = "ALTER TABLE [Approvers] ADD CONSTRAINT [PK_Approvers] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "ApproverGroups")
            {
                QueryCreate = "CREATE TABLE [ApproverGroups] ([ID] bigint IDENTITY (1,1) NOT NULL, [KingConfigID] bigint NOT NULL, [Name] nvarchar(100) NOT NULL);";
                QueryPrimary = "ALTER TABLE [ApproverGroups] ADD CONSTRAINT [PK_ApproverGroups] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "ApproverGroupMatch")
            {
                QueryCreate = "CREATE TABLE [ApproverGroupMatch] ([ID] bigint IDENTITY (1,1) NOT NULL, [ApproverID] bigint NOT NULL, [ApproverGroupID] bigint NOT NULL);";
                QueryPrimary = "ALTER TABLE [ApproverGroupMatch] ADD CONSTRAINT [PK_ApproverGroupMatch] PRIMARY KEY ([ID]);";
                // Both foreign keys need ApproverGroups and Approvers to exist; the upgrade
                // creates those two tables before ApproverGroupMatch.
                QueryForeignKey = "ALTER TABLE [ApproverGroupMatch] ADD CONSTRAINT [FK_ApproverGroupMatch_ApproverGroupID] FOREIGN KEY ([ApproverGroupID]) REFERENCES [ApproverGroups]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
                QueryForeignKey2 = "ALTER TABLE [ApproverGroupMatch] ADD CONSTRAINT [FK_ApproverGroupMatch_ApproverID] FOREIGN KEY ([ApproverID]) REFERENCES [Approvers]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
            }
            else if (tablename == "ApproverRuleMatch")
            {
                QueryCreate = "CREATE TABLE [ApproverRuleMatch]([ID] [bigint] IDENTITY(1,1) NOT NULL, [IsActive] [bit] NOT NULL, [RuleID] [bigint] NOT NULL, [ApproverID] [bigint] NULL, [MatchType] [nvarchar](50) NOT NULL, [ApproverGroup] [nvarchar](100) NULL);";
                QueryPrimary = "ALTER TABLE [ApproverRuleMatch] ADD CONSTRAINT [PK_ApproverRuleMatch] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "ApproveInvoices")
            {
                QueryCreate = "CREATE TABLE [ApproveInvoices]([ID] [bigint] IDENTITY(1,1) NOT NULL,[InvoiceID] [bigint] NOT NULL,[ApproverID] [bigint] NOT NULL,[ApprovalStatus] [int] NOT NULL,[ApproveBeforeDate] [datetime] NOT NULL,[Comments] [nvarchar](4000) NULL,[AddedDate] [datetime] NOT NULL,[LastUpdated] [datetime] NOT NULL);";
                QueryPrimary = "ALTER TABLE [ApproveInvoices] ADD CONSTRAINT [PK_ApproveInvoices] PRIMARY KEY ([ID]);";
                // Depends on BatchScannedInvoices from the creation script and on Approvers, which
                // the upgrade creates earlier.
                QueryForeignKey = "ALTER TABLE [ApproveInvoices] ADD CONSTRAINT [FK_ApproveInvoices_InvoiceID] FOREIGN KEY ([InvoiceID]) REFERENCES [BatchScannedInvoices]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
                QueryForeignKey2 = "ALTER TABLE [ApproveInvoices] ADD CONSTRAINT [FK_ApproveInvoices_ApproverID] FOREIGN KEY ([ApproverID]) REFERENCES [Approvers]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
            }
            else if (tablename == "UserAccess2")
            {
                // Adds only the UserAccess-to-Users foreign key to an existing UserAccess table.
                // If that constraint already exists, the statement throws and CreateTable returns
                // false.
                QueryForeignKey = "ALTER TABLE [UserAccess] ADD CONSTRAINT [FK_UserAccess_UserID] FOREIGN KEY ([UserID]) REFERENCES [Users]([ID]) ON DELETE CASCADE ON UPDATE NO ACTION;";
            }
            else if (tablename == "Keyword")
            {
                QueryCreate = "CREATE TABLE [Keyword]([ID] [bigint] IDENTITY(1,1) NOT NULL,[FilterType] [nvarchar](20) NOT NULL,[Keyword] [nvarchar](4000) NOT NULL,[CreditorNumber] [nvarchar](100) NOT NULL,[LedgerNumber] [nvarchar](100) NULL,[AdministratieCode] [nvarchar](50) NOT NULL,[SetLedger] [bit] NOT NULL,[SetCreditor] [bit] NOT NULL,[ExtraCreditorNumber] [nvarchar](100) NULL,[GenerateSplitrow] [bit] NOT NULL DEFAULT ('0'),[CreditorType] [nvarchar](20) NOT NULL);";
                QueryPrimary = "ALTER TABLE [Keyword] ADD CONSTRAINT [PK_Keyword] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "SplitRowConfig")
            {
                QueryCreate = "CREATE TABLE [SplitRowConfig]([ID] bigint IDENTITY(1, 1) NOT NULL,[CreditorNumber] nvarchar(50) NOT NULL,[AdministratieCode] nvarchar(50) NOT NULL,[SupplierArticleNumber] nvarchar(50) NULL,[VATPercentage] nvarchar(50) NULL,[InvoiceQuantity] nvarchar(50) NULL,[InvoiceCost] nvarchar(50) NULL);";
                QueryPrimary = "ALTER TABLE [SplitRowConfig] ADD CONSTRAINT [PK_SplitRowConfig] PRIMARY KEY ([ID]);";
            }
            else if (tablename == "ProcessedWarehouseReceipts")
            {
                QueryCreate = "CREATE TABLE [ProcessedWarehouseReceipts]([ID] bigint IDENTITY(1, 1) NOT NULL,[ScannedInvoiceID] bigint NOT NULL,[ReceiptNumber] nvarchar(50) NOT NULL,[ArticleNumber] nvarchar(50) NOT NULL,[InvoiceStock] decimal(18, 2) NOT NULL, [InvoicePrice] decimal(18, 2) NOT NULL, [RowNumber] nvarchar(3) NOT NULL);";
                QueryPrimary = "ALTER TABLE [ProcessedWarehouseReceipts] ADD CONSTRAINT [PK_ProcessedWarehouseReceipts] PRIMARY KEY ([ID]);";
            }

            // Statement order matters: the primary key and foreign keys alter the table that the
            // first statement creates.
            if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                try
                {
                    using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
                    {
                        SqlCeCommand cmd = null;
                        con.Open();
                        if (!string.IsNullOrWhiteSpace(QueryCreate))
                        {
                            cmd = new SqlCeCommand(QueryCreate, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryPrimary))
                        {
                            cmd = new SqlCeCommand(QueryPrimary, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryForeignKey))
                        {
                            cmd = new SqlCeCommand(QueryForeignKey, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryForeignKey2))
                        {
                            cmd = new SqlCeCommand(QueryForeignKey2, con);
                            cmd.ExecuteScalar();
                        }
                    }
                    return true;
                }
                catch (Exception ex)
                {
                    // The exception is discarded, and only the false result tells the caller that
                    // a step failed.
                    return false;
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                try
                {
                    using (SqlConnection con = new SqlConnection(ConnectionString))
                    {

                        SqlCommand cmd = null;
                        con.Open();
                        if (!string.IsNullOrWhiteSpace(QueryCreate))
                        {
                            cmd = new SqlCommand(QueryCreate, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryPrimary))
                        {
                            cmd = new SqlCommand(QueryPrimary, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryForeignKey))
                        {
                            cmd = new SqlCommand(QueryForeignKey, con);
                            cmd.ExecuteScalar();
                        }
                        if (!string.IsNullOrWhiteSpace(QueryForeignKey2))
                        {
                            cmd = new SqlCommand(QueryForeignKey2, con);
                            cmd.ExecuteScalar();
                        }
                    }
                    return true;
                }
                catch (Exception ex)
                {
                    return false;
                }
            }
            else
                return false;
        }

        private static void UpdateRowValues(string tablename, string columnname, string defaultvalue)
        {
            if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
            {
                con.Open();
                string cmdText = string.Format("UPDATE {0} SET {1} = @value", tablename, columnname);
                SqlCeCommand cmd = new SqlCeCommand(cmdText , con);
                cmd.Parameters.AddWithValue("@value", defaultvalue ?? "");
                cmd.ExecuteScalar();
                con.Close();
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                using (SqlConnection con = new SqlConnection(ConnectionString))
            {
                con.Open();
                string cmdText = string.Format("UPDATE {0} SET {1} = @value", tablename, columnname);
                SqlCommand cmd = new SqlCommand(cmdText, con);
                cmd.Parameters.AddWithValue("@value", defaultvalue ?? "");
                cmd.ExecuteScalar();
                con.Close();
                }
            }
        }

        /// <summary>
        /// Adds a column only when it is missing, so it can safely run again on every upgrade pass;
        /// an existing column keeps its type and default unchanged. The column list comes from a
        /// TOP 1 query filled into a DataTable. The adapter opens and closes the connection itself,
        /// and the schema is read even when the table has no rows. Errors, such as a missing table,
        /// are not caught.
        /// </summary>
        private static void CheckColumnExistElseAdd(string tablename, string columnname, string columntype, string defaultvalue, bool setdefaultvalue)
        {
            if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
            {
                DataTable dt = new DataTable();
                SqlCeDataAdapter da = new SqlCeDataAdapter(string.Format("Select TOP 1 * from {0}", tablename), con);
                da.Fill(dt);
                int idx = dt.Columns.IndexOf(columnname);
                dt.Dispose();

                // IndexOf returns -1 when the column is absent, which is the only case that alters
                // the table.
                if (idx == -1)
                {
                    con.Open();
                    SqlCeCommand cmd;
                    if (defaultvalue != null)
                    {
                        // The default is written as a quoted literal with single quotes doubled.
                        // Example: a default of O'Neil becomes DEFAULT 'O''Neil'.
                        cmd = new SqlCeCommand(string.Format("ALTER TABLE {0} ADD {1} {2} DEFAULT '{3}'",tablename, columnname, columntype, defaultvalue.Replace("'", "''")), con);
                    }
                    else
                    {
                        cmd = new SqlCeCommand(string.Format("ALTER TABLE {0} ADD {1} {2}", tablename, columnname, columntype), con);
                    }
                    cmd.ExecuteScalar();
                    con.Close();

                    // With a nullable column, SQL Server leaves existing rows NULL despite the
                    // DEFAULT clause. When setdefaultvalue is true, this UPDATE fills every
                    // existing row. A null defaultvalue with setdefaultvalue true sets the rows to
                    // an empty string.
                    if (setdefaultvalue)
                    {
                        // Existing KingConfig rows get 1 even though the column's DEFAULT is 0.
                        // Example: ("KingConfig", "useCustomConfig", "bit", "0", true) leaves new
                        // rows at 0 and marks every row already present with 1.
                        if (columnname == "useCustomConfig")
                            defaultvalue = "1";

                        con.Open();
                        cmd = new SqlCeCommand(string.Format("UPDATE {0} SET {1} = @value", tablename, columnname), con);
                        cmd.Parameters.AddWithValue("@value", defaultvalue ?? "");
                        cmd.ExecuteScalar();
                        con.Close();
                    }
                }
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                using (SqlConnection con = new SqlConnection(ConnectionString))
            {
                DataTable dt = new DataTable();
                SqlDataAdapter da = new SqlDataAdapter(string.Format("Select TOP 1 * from {0}", tablename), con);
                da.Fill(dt);
                int idx = dt.Columns.IndexOf(columnname);
                dt.Dispose();

                if (idx == -1)
                {
                    con.Open();
                    SqlCommand cmd;
                    if (defaultvalue != null)
                    {
                        // Same construction as the Compact branch: the names are formatted into
                        // the text and the default is quoted with single quotes doubled.
                        cmd = new SqlCommand(string.Format("ALTER TABLE {0} ADD {1} {2} DEFAULT '{3}'", tablename, columnname, columntype, defaultvalue.Replace("'", "''")), con);
                    }
                    else
                    {
                        cmd = new SqlCommand(string.Format("ALTER TABLE {0} ADD {1} {2}", tablename, columnname, columntype), con);
                    }
                    cmd.ExecuteScalar();
                    con.Close();

                    if (setdefaultvalue)
                    {
                        if (columnname == "useCustomConfig")
                            defaultvalue = "1";

                        con.Open();
                        cmd = new SqlCommand(string.Format("UPDATE {0} SET {1} = @value", tablename, columnname), con);
                        cmd.Parameters.AddWithValue("@value", defaultvalue ?? "");
                        cmd.ExecuteScalar();
                        con.Close();
                    }
                }
            }
            }
        }

        /// <summary>
        /// Issues ALTER COLUMN with the given type on each call, without comparing it to the
        /// current type. It always returns true when it returns at all. A missing table or column,
        /// or data that does not fit the new type, throws to the caller and stops the rest of the
        /// upgrade.
        /// </summary>
        private static object EditColumn (string tablename, string columnname, string columntype)
        {
        if (DBType == Enums.DatabaseType.SQLCeCompact)
            {
                using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
            {
                con.Open();
                    SqlCeCommand cmd = new SqlCeCommand(string.Format("ALTER TABLE {0} ALTER COLUMN {1} {2}", tablename, columnname, columntype), con);
                    cmd.ExecuteScalar();
                }
            }
            else if (DBType == Enums.DatabaseType.SQLServer)
            {
                using (SqlConnection con = new SqlConnection(ConnectionString))
                {
                    con.Open();
                    SqlCommand cmd = new SqlCommand(string.Format("ALTER TABLE {0} ALTER COLUMN {1} {2}", tablename, columnname, columntype), con);
                    cmd.ExecuteScalar();
                }
            }

            return true;
        }

        /// <summary>
        /// Maps a fixed key to one CREATE INDEX statement; an unknown key leaves the query empty
        /// and nothing runs. Any exception is swallowed, including the one raised when the index
        /// already exists, so repeated upgrade passes keep going. The approveinvoices2 index uses
        /// the Archived column of ApproveInvoices, which the upgrade adds before requesting this
        /// index.
        /// </summary>
        private static void CreateIndex(string IndexToCreate)
        {
            string QueryCreate = "";

            if (IndexToCreate == "approveinvoices1")
                QueryCreate = "CREATE NONCLUSTERED INDEX ix_InvoiceIDApprovalStatus ON [ApproveInvoices]([InvoiceID], [ApprovalStatus])";
            else if (IndexToCreate == "approveinvoices2")
                QueryCreate = "CREATE NONCLUSTERED INDEX ix_InvoiceIDArchivedApprovalStatus ON [ApproveInvoices]([ApprovalStatus],[InvoiceID],[Archived])";
            else if (IndexToCreate == "approveinvoices3")
                QueryCreate = "CREATE NONCLUSTERED INDEX ix_FactuurStatusKingConfigIDInvoiceTypeBatchScannedInvoices ON [BatchScannedInvoices]([FactuurStatus],[KingConfigID],[InvoiceType],[ID])";

            try
            {
                if (!string.IsNullOrWhiteSpace(QueryCreate))
                {
                    if (DBType == Enums.DatabaseType.SQLCeCompact)
                    {
                        using (SqlCeConnection con = new SqlCeConnection(ConnectionString))
                        {
                            con.Open();
                            using (SqlCeCommand cmd = new SqlCeCommand(QueryCreate, con))
                            {
                                cmd.ExecuteScalar();
                            }
                            con.Close();
                        }
                    }
                    else if (DBType == Enums.DatabaseType.SQLServer)
                    {
                        using (SqlConnection con = new SqlConnection(ConnectionString))
                        {
                            con.Open();
                            using (SqlCommand cmd = new SqlCommand(QueryCreate, con))
                            {
                                cmd.ExecuteScalar();
                            }
                            con.Close();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                //IndexToCreate exist, do nothing
            }
        }
        
        /// <summary>
        /// adds missing tables, columns and indexes to databases older than version 333 and stores the new database version
        /// </summary>
        private static void UpdateOldDatabaseTables(int databaseversion)
        {
            // A single threshold gates the whole list, so a database at any version below 333 goes
            // through every step. The add and create steps check before acting, which lets a
            // partly upgraded database repeat the list. Step order matters where a later step uses
            // an earlier one's result. Arguments to CheckColumnExistElseAdd are table, column, SQL
            // type, column default, and whether existing rows get that default.
            if (databaseversion < 333)
            {
                CheckColumnExistElseAdd("BatchScannedInvoices", "UseMiscCreditor", "bit", "0", true);
                //added for version 3.00
                CheckColumnExistElseAdd("KingConfig", "HandleArchive", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "UseMiscCreditor", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "SetMiscCreditor", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("KingConfig", "MovePDFToArchive", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "UseSystemDate", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "CheckCreditorFromList", "bit", "0", true);
                CheckColumnExistElseAdd("ScanDataRedirect", "AdministratieCode", "nvarchar(50)", null, false);
                //added for version 3.10
                CheckColumnExistElseAdd("KingConfig", "CustomJournalRowDescription", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "JournalRowDescription", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "SetDefaultTegenrekening", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "DefaultTegenrekening", "nvarchar(28)", null, false);
                CheckColumnExistElseAdd("KingConfig", "ArchiefstukOpmerkingveld", "nvarchar(40)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "FactuurStatus", "int", "0", true);
                // With a default of "0" but setdefaultvalue false, only rows inserted later get 0;
                // rows already present stay NULL.
                CheckColumnExistElseAdd("BatchScannedInvoices", "KingConfigID", "bigint", "0", false);
                // Widens existing columns in place. A database lacking one of these columns throws
                // here, which stops the upgrade before DBVersion is written.
                EditColumn("BatchScannedInvoices", "InvoiceTotal", "nvarchar(17)");
                EditColumn("BatchScannedInvoices", "InvoiceVATTotal", "nvarchar(17)");
                EditColumn("SplitInvoiceTotals", "LineTotal", "nvarchar(17)");
                EditColumn("SplitInvoiceTotals", "LineVATTotal", "nvarchar(17)");
                //user management and more
                CheckColumnExistElseAdd("KingConfig", "LastInvoiceID", "bigint", "0", true);
                EditColumn("BatchScannedInvoices", "VATNumber", "nvarchar(40)");
                CheckColumnExistElseAdd("BatchScannedInvoices", "InvoiceBookingDate", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "InvoiceCostBookingDate", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "InvoiceDueDate", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "ImportUserID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "EditUserID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "ApproveUserID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "ExportUserID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "isUsed", "bit", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "isUsedByID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "isApproved", "bit", "0", false);
                //extra columns for support external programs
                CheckColumnExistElseAdd("BatchScannedInvoices", "CustomXMLLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "InvoiceType", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "DAIngelezen", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "FAIngelezen", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "KingPDFLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "DAExternID", "nvarchar(40)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "BlockInKing", "bit", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "MatchNumberType", "int", "1", true);
                // Version filters on isDefault. Because every existing row is set to 0 here,
                // Version keeps returning 0 until some row is marked as default.
                CheckColumnExistElseAdd("KingConfig", "isDefault", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "useCustomConfig", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "ImportInProgress", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "CustomDev", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "CustomDev_PDFLocation1", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "CustomDev_XMLLocation1", "nvarchar(200)", null, false);
                //extra columns for sales invoice support
                CheckColumnExistElseAdd("KingConfig", "KingDagboekCodeVerkoopfacturen", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "LocatiePDFScanBestandenVerkoopfacturen", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "UseMiscCreditorSalesInvoice", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "DefaultMiscCreditorSalesInvoice", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("KingConfig", "SetDefaultTegenrekeningSalesInvoice", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "DefaultTegenrekeningSalesInvoice", "nvarchar(28)", null, false);
                CheckColumnExistElseAdd("KingConfig", "CheckCreditorFromListSalesInvoice", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "ProcessSalesInvoices", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "KingDigitaalArchiefsoortCodeSalesInvoice", "nvarchar(50)", null, false);
                // Repeats an earlier call for the same column, so on this pass it finds the column
                // present and does nothing.
                CheckColumnExistElseAdd("KingConfig", "KingDagboekCodeVerkoopfacturen", "nvarchar(50)", null, false);
                //Tabellen en kolommen toegevoegd ten behoeve van de nieuwe RelatieInterface Webservice
                CheckColumnExistElseAdd("KingConfig", "KingJobNumberExportCreditors", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("KingConfig", "KingJobFoutLogCreditors", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "KingJobNumberExportDebtors", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("KingConfig", "KingJobFoutLogDebtors", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "AllowNewRelations", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "LocationNewCreditorXML", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "BestandsnaamCreditorExportbestand", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "LocationNewDebtorXML", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "BestandsnaamDebtorExportbestand", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "PDFScanArchiveLocationSalesInvoice", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "AllowBlockInvoices", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "KingWebserviceLocation", "nvarchar(100)", null, false);
                CheckColumnExistElseAdd("KingConfig", "LastSalesInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("KingConfig", "AdmiDescription", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "isEnabled", "bit", "1", true);

                //verlengen van tegenrekening nummer
                EditColumn("KingConfig", "DefaultTegenrekening", "nvarchar(28)");
                EditColumn("KingConfig", "DefaultTegenrekeningSalesInvoice", "nvarchar(28)");

                EditColumn("BatchScannedInvoices", "ExternalCustomerID", "nvarchar(100)");
                EditColumn("BatchScannedInvoices", "ExternalInvoiceID", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "CreditorNumber", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "OldVAT", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "NewVAT", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "InvoiceNumberStyle", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "OldExternalCustomerID", "nvarchar(100)");
                EditColumn("ScanDataRedirect", "NewExternalCustomerID", "nvarchar(100)");
                //controleer of users tabel bestaat, anders aanmaken (maakt ook foreign key aan)
                CreateTableIfMissing("Users");
                CreateTableIfMissing("UserAccess");
                CheckColumnExistElseAdd("SplitInvoiceTotals", "RowBookingDate", "nvarchar(30)", null, false);

                CheckColumnExistElseAdd("SplitInvoiceTotals", "RememberForThisCreditor", "bit", "0", false);

                // This order creates Approvers and ApproverGroups before ApproverGroupMatch and
                // ApproveInvoices, whose foreign keys reference them.
                CreateTableIfMissing("WorkflowRules");
                CreateTableIfMissing("Approvers");
                CreateTableIfMissing("ApproverGroups");
                CreateTableIfMissing("ApproverGroupMatch");
                CreateTableIfMissing("ApproverRuleMatch");
                CreateTableIfMissing("ApproveInvoices");
                // Tables just built by CreateTable already have these columns, so these calls only
                // add them to Approvers tables created without them.
                CheckColumnExistElseAdd("Approvers", "KingConfigID", "bigint", "0", false);
                CheckColumnExistElseAdd("Approvers", "ApproverGroup", "nvarchar(100)", null, false);

                CheckColumnExistElseAdd("KingConfig", "KingJobNumberExportLedgers", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("KingConfig", "KingJobFoutLogLedgers", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "LocationNewLedgerXML", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "BestandsnaamLedgerExportbestand", "nvarchar(50)", null, false);

                // The nested check runs only for databases below 212 and adds the UserAccess
                // foreign key to a UserAccess table that predates it.
                if (databaseversion < 212)
                {
                CreateTableIfMissing("UserAccess2");
                }

                //add only if not exist
                CheckColumnExistElseAdd("UserAccess", "ManageWorkflow", "bit", "0", true);
                CheckColumnExistElseAdd("UserAccess", "WorkflowApprover", "bit", "0", true);
                CheckColumnExistElseAdd("Users", "WorkflowUser", "bit", "0", true);
                CheckColumnExistElseAdd("Users", "UserEmail", "nvarchar(100)", null, false);
                CheckColumnExistElseAdd("Approvers", "UserID", "bigint", "0", false);
                CheckColumnExistElseAdd("Approvers", "isActive", "bit", "1", true);
                CheckColumnExistElseAdd("BatchScannedInvoices", "isReadyForExport", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WorkflowMaxDays", "int", "7", true);
                CheckColumnExistElseAdd("KingConfig", "WorkflowOverruleStatus", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "WorkflowKeepBlockWhenApproved", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "EnableWorkflow", "bit", "1", true);
                CheckColumnExistElseAdd("UserAccess", "DeleteApproveInvoices", "bit", "0", true);
                CheckColumnExistElseAdd("UserAccess", "EditInvoiceApproverList", "bit", "1", true);

                CheckColumnExistElseAdd("KingConfig", "ExportAsOneBG", "bit", "0", true);

                CheckColumnExistElseAdd("KingConfig", "ManualItemNumber", "bit", "0", true);
                // A null default with setdefaultvalue true creates the column without a DEFAULT
                // and then sets every existing row to an empty string.
                CheckColumnExistElseAdd("KingConfig", "ManualItemNumberDescription", "nvarchar(30)", null, true);
                CheckColumnExistElseAdd("KingConfig", "ManualItemNumberSalesInvoices", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "ManualItemNumberDescriptionSalesInvoices", "nvarchar(30)", null, true);

                // The column is added as nvarchar(10) and then widened to nvarchar(30). An older
                // database with the narrower column is widened the same way.
                CheckColumnExistElseAdd("BatchScannedInvoices", "ItemNumber", "nvarchar(10)", null, false);
                EditColumn("BatchScannedInvoices", "ItemNumber", "nvarchar(30)");

                CheckColumnExistElseAdd("KingConfig", "ManualItemNumberISExternalInvoiceID", "bit", "0", true);
                CheckColumnExistElseAdd("UserAccess", "LastSalesInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("UserAccess", "LastInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("KingConfig", "SalesInvoiceStripKingNumber", "bit", "0", true);

                CheckColumnExistElseAdd("BatchScannedInvoices", "CurrencyCode", "nvarchar(30)", null, false);
                CheckColumnExistElseAdd("KingConfig", "NoneVATCompany", "bit", "0", true);
                CheckColumnExistElseAdd("BatchScannedInvoices", "JournalrowReferenceNumber", "nvarchar(100)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "NotSureAboutVATCode", "bit", "0", false);

                CheckColumnExistElseAdd("ApproveInvoices", "ApproveInvoiceGUID", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("ApproveInvoices", "ApproveOrder", "int", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "DoNotBlockInvoice", "bit", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "MatchingRules", "int", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "MinimumApprovers", "int", "0", false);
                CheckColumnExistElseAdd("Approvers", "ApproverGUID", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("ApproverRuleMatch", "ApproveOrder", "int", "0", false);
                CheckColumnExistElseAdd("ApproverRuleMatch", "DoNotBlockInvoice", "bit", "0", false);
                CheckColumnExistElseAdd("ApproverRuleMatch", "MinimumApprovers", "int", "0", false);

                CheckColumnExistElseAdd("KingConfig", "ArchiveJobNumber", "nvarchar(3)", null, false);
                CheckColumnExistElseAdd("KingConfig", "JournalJobNumber", "nvarchar(3)", null, false);
                CheckColumnExistElseAdd("KingConfig", "CreditorJobNumber", "nvarchar(3)", null, false);
                CheckColumnExistElseAdd("KingConfig", "DebtorJobNumber", "nvarchar(3)", null, false);
                CheckColumnExistElseAdd("KingConfig", "LedgerJobNumber", "nvarchar(3)", null, false);

                // Existing KingConfig rows receive the string 8080 through the fill step, and new
                // rows get the same value from the DEFAULT clause.
                CheckColumnExistElseAdd("KingConfig", "KingWebservicePort", "nvarchar(4)", "8080", true);

                CheckColumnExistElseAdd("KingConfig", "ProcessPaymentDiscounts", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "PaymentDiscountDefaultDescription", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("KingConfig", "ProcessGAccounts", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "GAccountVRName", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "GAccountPercentageVRName", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "GAccountDefaultDescription", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("KingConfig", "SplitRowsVATIncluded", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "SplitRowsVATIncludedSalesInvoices", "bit", "1", true);

                CheckColumnExistElseAdd("KingConfig", "EnableWorkflowTemporaryPDFLocation", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WorkflowTemporaryPDFLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "TemporaryPDFLocation", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("BatchScannedInvoices", "ProcessorQuestion", "nvarchar(4000)", null, false);
                // Existing split rows receive FAC, so rows created before this column exist carry
                // the same line type as new ones.
                CheckColumnExistElseAdd("SplitInvoiceTotals", "LineType", "nvarchar(10)", "FAC", true);
                CheckColumnExistElseAdd("KingConfig", "CalcPaymentDiscountOnTaxIncluded", "bit", "1", true);

                CheckColumnExistElseAdd("ApproveInvoices", "InvoicePortalAddedDate", "datetime", null, false);
                CheckColumnExistElseAdd("ApproveInvoices", "InvoicePortalLastUpdated", "datetime", null, false);
                CheckColumnExistElseAdd("KingConfig", "LastInvoicePortalSync", "datetime", null, false);

                CheckColumnExistElseAdd("KingConfig", "PortalInvoiceHotFolderLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "PortalSalesInvoiceHotFolderLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "PortalInternetbankingLocation", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("Users", "AzureADGuid", "nvarchar(100)", null, false);
                CheckColumnExistElseAdd("Users", "PortalCustomer", "bit", "0", true);
                CheckColumnExistElseAdd("Users", "PortalCustomerKingAdministratieCode", "nvarchar(100)", null, false);

                CheckColumnExistElseAdd("UserAccess", "UploadInvoicesViaPortal", "bit", "0", true);

                CheckColumnExistElseAdd("ApproveInvoices", "SentDeletedToPortal", "bit", "0", true);
                CheckColumnExistElseAdd("ApproveInvoices", "SentFinishedToPortal", "bit", "0", true);

                CheckColumnExistElseAdd("KingConfig", "UBLInvoiceLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "UBLSalesInvoiceLocation", "nvarchar(200)", null, false);
                CheckColumnExistElseAdd("KingConfig", "InvoiceSharingUser", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "InvoiceSharingPassword", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "InvoiceSharingApiKey", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "ProcessUBLInvoices", "bit", "0", true);

                CheckColumnExistElseAdd("KingConfig", "StoreCoveUser", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "StoreCovePassword", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "StoreCoveApiKey", "nvarchar(50)", null, false);

                CheckColumnExistElseAdd("KingConfig", "Go2UBLKvK", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "Go2UBLAccount", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "Go2UBLPassword", "nvarchar(50)", null, false);

                CheckColumnExistElseAdd("UserAccess", "LastUBLInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("UserAccess", "LastUBLSalesInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("KingConfig", "LastUBLInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("KingConfig", "LastUBLSalesInvoiceID", "bigint", "0", true);
                CheckColumnExistElseAdd("BatchScannedInvoices", "UBLLocation", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("KingConfig", "EnableOrderMatching", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "EnableProjectMatching", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "ProjectMatchingLedgernumber", "nvarchar(28)", null, false);
                // The default "NotRequired" applies only to rows inserted later, because the fill
                // flag is false.
                CheckColumnExistElseAdd("KingConfig", "ProjectMatchingLedgernumberSalesInvoice", "nvarchar(28)", "NotRequired", false);

                CheckColumnExistElseAdd("KingConfig", "WorkflowCommentRequired", "nvarchar(20)", null, false);

                CheckColumnExistElseAdd("SplitInvoiceTotals", "LineInvoiceReference", "nvarchar(40)", null, false);

                CheckColumnExistElseAdd("KingConfig", "HideReferenceWhenBookingMade", "bit", "0", true);

                CheckColumnExistElseAdd("KingConfig", "WarehouseDifferenceNotAllowed", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WarehouseDifferenceLimit", "decimal(4,2)", null, false);

                // The table is created before the Keyword column additions below, which then only
                // act on Keyword tables built without those columns.
                CreateTableIfMissing("Keyword");

                CheckColumnExistElseAdd("ApproverRuleMatch", "ApproverGroupOrder", "int", "0", true);
                CheckColumnExistElseAdd("ApproveInvoices", "ApproverGroup", "int", "0", true);
                CheckColumnExistElseAdd("ApproveInvoices", "ApproverGroupOrder", "int", "0", true);

                //keyword versie
                CheckColumnExistElseAdd("Keyword", "SetVATCode", "bit", "0", false);
                CheckColumnExistElseAdd("Keyword", "GenerateSplitRowVAT", "bit", "0", false);
                CheckColumnExistElseAdd("Keyword", "KingVATCode", "nvarchar(8)", null, false);
                CheckColumnExistElseAdd("Keyword", "SetJournalRowDescription", "bit", "0", false);
                CheckColumnExistElseAdd("Keyword", "JournalRowDescription", "nvarchar(50)", null, false);

                CheckColumnExistElseAdd("BatchScannedInvoices", "BlockInKingComments", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("KingConfig", "WarehouseEnterQuantities", "bit", "0", true);

                // These defaults reach only rows inserted later; existing KingConfig rows keep
                // NULL in both columns.
                CheckColumnExistElseAdd("KingConfig", "WebserviceVersion", "nvarchar(10)", "V2", false);
                CheckColumnExistElseAdd("KingConfig", "WebserviceProtocol", "nvarchar(10)", "http://", false);
                CheckColumnExistElseAdd("KingConfig", "PasswordOsp", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "PasswordTest", "nvarchar(50)", null, false);

                CheckColumnExistElseAdd("BatchScannedInvoices", "ExcelLocation", "nvarchar(200)", null, false);

                CreateTableIfMissing("SplitRowConfig");

                CheckColumnExistElseAdd("SplitInvoiceTotals", "LineCurrencyCode", "nvarchar(30)", null, false);

                CheckColumnExistElseAdd("ApproveInvoices", "ForwardToApproverID", "bigint", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "CreateByApproverID", "bigint", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "CreatedByApproverComment", "nvarchar(4000)", null, false);
                // Archived must exist before CreateIndex builds the approveinvoices2 index over
                // it.
                CheckColumnExistElseAdd("ApproveInvoices", "Archived", "bit", "0", false);
                CheckColumnExistElseAdd("ApproveInvoices", "ApproverCommentForNextApprover", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("ApproveInvoices", "LockForwarding", "bit", "0", false);

                CheckColumnExistElseAdd("KingConfig", "TempPDFLocationSELVINIAServer", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("SplitRowConfig", "LineDescription", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("SplitRowConfig", "MatchType", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("SplitRowConfig", "LineAmount", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("SplitRowConfig", "VATTotal", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("SplitRowConfig", "LineIncludesVAT", "bit", "0", true);
                CheckColumnExistElseAdd("SplitRowConfig", "Enabled", "bit", "1", true);

                // Existing keywords receive INV, which matches the default for new rows.
                CheckColumnExistElseAdd("Keyword", "KeywordType", "nvarchar(8)", "INV", true);

                CheckColumnExistElseAdd("SplitRowConfig", "UseColumnId", "bit", "0", true);
                CheckColumnExistElseAdd("SplitRowConfig", "FirstLineAreValues", "bit", "0", true);
                CheckColumnExistElseAdd("SplitRowConfig", "TrimDescription", "bit", "0", true);

                CheckColumnExistElseAdd("KingConfig", "AllowedToForwardInvoice", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "ShowWorkflowRemarks", "bit", "1", true);

                CheckColumnExistElseAdd("KingConfig", "EditInvoiceInKing", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "EditApproversInDashboard", "bit", "1", true);

                CheckColumnExistElseAdd("KingConfig", "SkipZeroSplitRow", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "RequireMinimumOneApprover", "bit", "0", true);

                CheckColumnExistElseAdd("ApproveInvoices", "PortalApprovalGUID", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("ApproveInvoices", "SyncToPortal", "bit", "0", true);

                CheckColumnExistElseAdd("SplitRowConfig", "FileType", "nvarchar(3)", null, false);

                CheckColumnExistElseAdd("KingConfig", "ApproverCanAccessDashboard", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "PasswordRemoveInvoice", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("ApproveInvoices", "TemporaryPDFLocation", "nvarchar(200)", null, false);

                //release 2.85 required database modifications
                CheckColumnExistElseAdd("KingConfig", "WarehouseKingDagboekCode", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "WarehouseReceiptMonths", "int", "1", true);
                CheckColumnExistElseAdd("KingConfig", "CustomDev_AdmiCode", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "CustomDev_VRBuyingLedgerNumber", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "ExportInDateOrder", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "PaymentCreditReductionDefaultDescription", "nvarchar(200)", null, false);

                CheckColumnExistElseAdd("BatchScannedInvoices", "DirectDebitInvoice", "bit", "0", true);

                //release 3.00 required database modifications
                CreateTableIfMissing("ProcessedWarehouseReceipts");
                CheckColumnExistElseAdd("KingConfig", "UseWarehouseReceiptDate", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WarehouseReceiptNumberInDescription", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WarnForRequiredFields", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "WarnForIBANRequired", "bit", "1", true);
                CheckColumnExistElseAdd("KingConfig", "WarnForVATRequired", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "WarnForCompanyRequired", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "HideInvoiceBookingDateField", "bit", "0", true);
                CheckColumnExistElseAdd("KingConfig", "HideInvoiceCostBookingDateField", "bit", "0", true);

                // Widens precision and scale from the (18, 2) used by CreateTable. Example: a
                // value of 12.345 can now be stored with all three decimals.
                EditColumn("ProcessedWarehouseReceipts", "InvoiceStock", "decimal(19,3)");
                EditColumn("ProcessedWarehouseReceipts", "InvoicePrice", "decimal(19,3)");

                CheckColumnExistElseAdd("ApproverRuleMatch", "MaxApprovalValue", "decimal(18,2)", null, false);

                CheckColumnExistElseAdd("Keyword", "SetWarehouseCreditor", "bit", "0", true);

                CheckColumnExistElseAdd("BatchScannedInvoices", "WarehouseCreditorNumber", "nvarchar(20)", null, false);

                CheckColumnExistElseAdd("BatchScannedInvoices", "Total", "decimal(18, 2)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "VATTarriff", "decimal(18, 2)", null, false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "VATTotal", "decimal(18, 2)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "Total", "decimal(18, 2)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "VATTariff", "decimal(18, 2)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "VATTotal", "decimal(18, 2)", null, false);

                // This runs only for databases below 318 and rewrites approval timestamps from the
                // stored portal times.
                if (databaseversion < 318)
                {
                    CorrectLastUpdateTimeProcessedApprovals();
                }

                //release 3.30
                CheckColumnExistElseAdd("KingConfig", "PriceDiffLedgerNumber", "nvarchar(28)", null, false);

                // An empty-string default becomes DEFAULT '' for new rows, and existing rows are
                // not filled.
                CheckColumnExistElseAdd("ProcessedWarehouseReceipts", "RowNumber", "nvarchar(3)", "", false);
                CheckColumnExistElseAdd("KingConfig", "AnonimizeLogging", "bit", "0", true);

                // The indexes are requested after the columns they cover exist, and a failure such
                // as an index that already exists is ignored.
                CreateIndex("approveinvoices1");
                CreateIndex("approveinvoices2");
                CreateIndex("approveinvoices3");

                //Release 3.31 changes
                CheckColumnExistElseAdd("BatchScannedInvoices", "EditedByApproverID", "bigint", "0", false);
                CheckColumnExistElseAdd("BatchScannedInvoices", "EditedFields", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "EditedSplitRow", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("UserAccess", "InvoiceEditRights", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "EditedByApproverID", "bigint", "0", false);

                //Release 3.32 changes
                CheckColumnExistElseAdd("BatchScannedInvoices", "CustomPaymentConditionType", "int", null, false);
                CheckColumnExistElseAdd("ScanDataRedirect", "CustomPaymentConditionType", "int", null, false);

                CheckColumnExistElseAdd("KingConfig", "ImportStartDateTime", "datetime", null, false);

                //Release 3.32c
                CheckColumnExistElseAdd("KingConfig", "ProjectMutationJobNumber", "nvarchar(3)", null, false);

                CheckColumnExistElseAdd("SplitInvoiceTotals", "ProjectCode", "nvarchar(10)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "SubProjectCode", "nvarchar(40)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "ProjectTariffCode", "nvarchar(20)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "ProjectDescription", "nvarchar(4000)", null, false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "ProjectCategories", "nvarchar(4000)", null, false);

                CheckColumnExistElseAdd("SplitInvoiceTotals", "DirectCost", "bit", "0", false);
                CheckColumnExistElseAdd("SplitInvoiceTotals", "LedgerBeforeDirectCost", "nvarchar(28)", null, false);

                CheckColumnExistElseAdd("KingConfig", "ProjectKingDagboekCode", "nvarchar(50)", null, false);
                CheckColumnExistElseAdd("KingConfig", "EnableProjectMutations", "bit", "0", true);

                CheckColumnExistElseAdd("SplitInvoiceTotals", "ProjectMutationNumber", "nvarchar(10)", null, false);

                //finish db update
                CheckColumnExistElseAdd("KingConfig", "DBVersion", "int", 333.ToString(), false);
                UpdateRowValues("KingConfig", "DBVersion", 333.ToString());
            }
        }

        /// <summary>
        /// update all processed workflow approvals last update time, so every approval history can be sync with the portal
        /// </summary>
        private static void CorrectLastUpdateTimeProcessedApprovals()
        {
            try
            {
                // Loads the processed approvals that need correcting; the selection rule lives in
                // WorkflowApproveInvoiceDAL.
                List<WorkflowApproveInvoiceDAL> approval = WorkflowApproveInvoiceDAL.GetToCorrectLastUpdateTimeProcessedApprovals();
                // Parallel.ForEach processes items on thread-pool threads, so
                // UpdateApproveInvoiceLastUpdated can run for several approvals at once, in no
                // fixed order.
                Parallel.ForEach(approval, approveinvoice =>
                {
                    if (approveinvoice.InvoicePortalLastUpdated != null) //should/must allways be filled in database for that approval
                    {
                        // Looks up the local time zone by its id. ConvertTimeFromUtc treats
                        // InvoicePortalLastUpdated as UTC. Example: 10:00 UTC in a zone one hour
                        // ahead gives a LastUpdated of 11:00.
                        TimeZoneInfo WindowsTimeZone = TimeZoneInfo.FindSystemTimeZoneById(TimeZoneInfo.Local.Id);
                        approveinvoice.LastUpdated = TimeZoneInfo.ConvertTimeFromUtc((DateTime)approveinvoice.InvoicePortalLastUpdated, WindowsTimeZone);
                        WorkflowApproveInvoiceDAL.UpdateApproveInvoiceLastUpdated(approveinvoice);
                    }
                });
            }
            catch (Exception ex)
            {
                //fout optreden, maar doorgaan
            }
        }
    }
}
