/*
 * Keeps the signed-in user's identity and rights in one lazily created shared instance. Validate
 * checks the UserName and TempPassword already placed on that instance against LoggedInUserDAL and
 * returns the outcome as a separate object. GetUserRights writes the rights flags into the shared
 * instance itself.
 */
using System;
using System.Text;
using SELVINIA.Common.Model;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using System.Security.Cryptography;

namespace SELVINIA.Common.Singletons
{
    public sealed class LoggedInUser
    {
        public static LoggedInUser Instance { get { return lazy.Value; } }

        private LoggedInUser() { }

        private static readonly Lazy<LoggedInUser> lazy = new Lazy<LoggedInUser>(() => new LoggedInUser());

        #region instance fields

        public long UserID { get; set; }

        public string UserName { get; set; }

        public string TempPassword { get; set; }

        public bool AllowedLogin { get; set; }

        public bool isAdmin { get; set; }

        public bool isWorkflowUser { get; set; }

        #endregion

        public static LoggedInUser Validate()
        {
            LoggedInUser LoggedInUser = LoggedInUser.Instance;

            // The password comes first, then the username, so TempPassword "pw" with UserName
            // "user1" hashes "pwuser1"; the DAL receives the Base64 text of the SHA-1 digest.
            string passwdcombo = LoggedInUser.TempPassword + LoggedInUser.UserName;
            HashAlgorithm hash = new SHA1CryptoServiceProvider();
            Byte[] passBytes = System.Text.Encoding.UTF8.GetBytes(passwdcombo);
            Byte[] passHash = hash.ComputeHash(passBytes);

            hash.Clear();
            // Starts as a default user (UserID 0, AllowedLogin false), which is what returns if
            // the DAL call throws.
            LoggedInUser User = new LoggedInUser();
            try
            {
                LoggedInUserDAL loginresult = LoggedInUserDAL.Validate(LoggedInUser.UserName, System.Convert.ToBase64String(passHash));

                // On success the result is a new object with TempPassword emptied; Instance itself
                // is not updated here.
                User = new LoggedInUser() { UserID = loginresult.UserID, UserName = loginresult.UserName, AllowedLogin = loginresult.AllowedLogin, isAdmin = loginresult.isAdmin, isWorkflowUser = loginresult.isWorkflowUser, TempPassword = "" };
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
            return User;
        }

        public static LoggedInUser GetUserRights(Int64 UserID)
        {
            LoggedInUser Myresult = new LoggedInUser();

            try
            {
                LoggedInUserDAL result = new LoggedInUserDAL();
                result = LoggedInUserDAL.GetUserRights(UserID);
                if (result != null)
                {
                    LoggedInUser.Instance.AllowedLogin = result.AllowedLogin;
                    LoggedInUser.Instance.isAdmin = result.isAdmin;
                    LoggedInUser.Instance.isWorkflowUser = result.isWorkflowUser;
                }
                else
                {
                    // When no rights record comes back, all three flags on Instance are set to
                    // false, which denies login.
                    LoggedInUser.Instance.AllowedLogin = false;
                    LoggedInUser.Instance.isAdmin = false;
                    LoggedInUser.Instance.isWorkflowUser = false;
                }
            }
            catch (Exception e)
            {
                // If the DAL call throws, the message goes to the console and Instance keeps its
                // earlier rights.
                Console.WriteLine(e.Message);
            }
            // The rights end up on Instance; the returned object is a new default one.
            return Myresult;
        }
    }
}
