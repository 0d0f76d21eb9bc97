using SELVINIA.DAL;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// The application database as the screens set it up: its connection string and type are
    /// the data layer's, so setting them points every later database call at this database.
    /// </summary>
    public class Database
    {
        public string ConnectionString
        {
            get { return DatabaseDAL.ConnectionString; }
            set { DatabaseDAL.ConnectionString = value; }
        }

        public Enums.Enums.DatabaseType DBType
        {
            get { return DatabaseDAL.DBType; }
            set { DatabaseDAL.DBType = value; }
        }

        public static string CheckDBExistOrCreate()
        {
            return DatabaseDAL.CheckDBExistOrCreate();
        }
    }
}
