// Stand-in for Microsoft SQL Server Compact (System.Data.SqlServerCe): the connection, engine,
// transaction and exception, handing on to SQLite through Mono.Data.Sqlite. The .sdf file named by
// "Data Source" is a SQLite database file; other keys (Password, Max Database Size ...) are ignored.
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : DbConnection
    {
        private string connectionString;
        internal SqliteConnection Inner;

        public SqlCeConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return connectionString; }
            set { connectionString = value; }
        }

        // SQL CE gives the file path here; the DAL tests it with File.Exists.
        public override string Database { get { return FilePath(connectionString); } }

        public override string DataSource { get { return Database; } }

        public override string ServerVersion { get { return Inner?.ServerVersion; } }

        public override ConnectionState State { get { return Inner?.State ?? ConnectionState.Closed; } }

        internal static string FilePath(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString ?? "" };
            object source;
            if (!builder.TryGetValue("Data Source", out source))
                return "";
            // A Windows path names folders with backslashes; here they are the path separator.
            return Path.DirectorySeparatorChar == '\\' ? (string)source : ((string)source).Replace('\\', Path.DirectorySeparatorChar);
        }

        public override void Open()
        {
            if (State == ConnectionState.Open)
                throw new InvalidOperationException("The connection is already open.");
            string path = Database;
            // SQLite would create a missing file; SQL CE refuses to open it.
            if (!File.Exists(path))
                throw new SqlCeException("The database file cannot be found. Check the path to the database. [ Data Source = " + path + " ]", null);
            try
            {
                Inner = new SqliteConnection("Data Source=" + path);
                Inner.Open();
                // SQL CE enforces foreign keys (and their ON DELETE CASCADE); SQLite only when asked.
                using (var pragma = new SqliteCommand("PRAGMA foreign_keys = ON", Inner))
                    pragma.ExecuteNonQuery();
            }
            catch (SqliteException ex)
            {
                Inner = null;
                throw new SqlCeException(ex.Message, ex);
            }
        }

        public override void Close()
        {
            Inner?.Close();
            Inner = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                Close();
            base.Dispose(disposing);
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException("SQL Server Compact has one database per file.");
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            return new SqlCeTransaction(this, Inner.BeginTransaction());
        }

        protected override DbCommand CreateDbCommand()
        {
            return new SqlCeCommand { Connection = this };
        }
    }

    public sealed class SqlCeTransaction : DbTransaction
    {
        private readonly SqlCeConnection connection;
        internal readonly SqliteTransaction Inner;

        internal SqlCeTransaction(SqlCeConnection connection, SqliteTransaction inner)
        {
            this.connection = connection;
            Inner = inner;
        }

        protected override DbConnection DbConnection { get { return connection; } }

        public override IsolationLevel IsolationLevel { get { return Inner.IsolationLevel; } }

        public override void Commit() { Inner.Commit(); }

        public override void Rollback() { Inner.Rollback(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                Inner.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class SqlCeEngine : IDisposable
    {
        private readonly string connectionString;

        public SqlCeEngine(string connectionString)
        {
            this.connectionString = connectionString;
        }

        // Makes the empty database file; like SQL CE it fails when the file is already there. An
        // empty file is a valid empty SQLite database.
        public void CreateDatabase()
        {
            string path = SqlCeConnection.FilePath(connectionString);
            try
            {
                File.Open(path, FileMode.CreateNew).Dispose();
            }
            catch (IOException ex)
            {
                throw new SqlCeException((File.Exists(path) ? "The database file already exists. " : "The path is not valid. ") + "[ Data Source = " + path + " ]", ex);
            }
        }

        public void Dispose() { }
    }

    public sealed class SqlCeException : DbException
    {
        public SqlCeException(string message, Exception innerException) : base(message, innerException) { }
    }
}
