/*
 * Looks up rows of the User table through a context from DatabaseDAL and maps them into this
 * class, which doubles as the result type for a user's identity and rights flags. Validate matches
 * a user name and password pair, while GetUserRights reads only the rights flags for a known ID.
 * Each call opens and disposes its own context, so the methods share no state.
 */
using System.Linq;
using SELVINIA.Helpers;
namespace SELVINIA.DAL
{
    public class LoggedInUserDAL
    { 
        public long UserID { get; set; }
        public string UserName { get; set; }
        public string TempPassword { get; set; }
        public bool AllowedLogin { get; set; }
        public bool isAdmin { get; set; }
        public bool isWorkflowUser { get; set; }
        public static LoggedInUserDAL Validate(string UserName, string Password)
        {
            LoggedInUserDAL data = new LoggedInUserDAL();
            using (var ctx = DatabaseDAL.Context)
            {
                try
                {
                    // Both where clauses must hold; FirstOrDefault yields the first matching row
                    // or null. TempPassword is not set here.
                    data = (from user in ctx.GetTable<SQL.User>()
                            where user.UserName == UserName
                            where user.Password == Password
                            select new LoggedInUserDAL 
                            {   UserID = user.ID,
                                UserName = user.UserName,
                                AllowedLogin = user.Login,
                                isAdmin = user.Admin,
                                isWorkflowUser = user.WorkflowUser}).FirstOrDefault();
                    // With no match, a sentinel is returned instead of null: UserID -1, empty name
                    // and every flag false, so callers can test AllowedLogin without a null check.
                    if(data == null)
                    {
                        data = new LoggedInUserDAL();
                        data.isAdmin = false;
                        data.isWorkflowUser = false;
                        data.UserID = -1;
                        data.UserName = "";
                        data.AllowedLogin = false;
                    }
                }
                catch
                {
                    throw;
                }
            }
            return data;

        }

        public static LoggedInUserDAL GetUserRights(long UserID)
        {
            LoggedInUserDAL data = new LoggedInUserDAL();
            using (var ctx = DatabaseDAL.Context)
            {
                try
                {
                    // Only the three flags are projected, so UserID stays 0 and UserName null; an
                    // unknown ID returns null, unlike Validate.
                    data = (from user in ctx.GetTable<SQL.User>()
                            where user.ID == UserID
                            select new LoggedInUserDAL
                            {
                                AllowedLogin = user.Login,
                                isAdmin = user.Admin,
                                isWorkflowUser = user.WorkflowUser
                            }).FirstOrDefault();
                }
                catch
                {
                    throw;
                }
            }
            return data;
        }
    }
}
