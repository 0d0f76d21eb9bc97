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
