/*
 * Reads and writes the User table through this flat object. Each static method opens its own
 * context from DatabaseDAL.Context and disposes it before returning. Reads copy columns into new
 * UserDAL instances, mapping the AzureADGuid column to AzureADAccount and a null PortalCustomer to
 * false. SaveUser chooses update or insert by whether ID is 0, and DeleteUser removes a user by
 * ID. The lookups by ID or by Azure AD value return a list, a name or null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Linq;
using SQL;
using SELVINIA.Helpers;

namespace SELVINIA.DAL
{
    public class UserDAL
    {

        public long ID { get; set; }
        
        public string UserName { get; set; }

        public string UserEmail { get; set; }

        public string Password { get; set; }

        public bool Login { get; set; }

        public bool Admin { get; set; }

        public bool WorkflowUser { get; set; }

        /// <summary>
        /// Holds the value of the User table's AzureADGuid column, in both reads and writes.
        /// </summary>
        public string AzureADAccount { get; set; }

        public bool PortalCustomer { get; set; }

        public string PortalCustomerKingAdministratieCode { get; set; }

        public static List<UserDAL> GetUsers() 
        {
            List<UserDAL> users = new List<UserDAL>();

            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    // Returns every user ordered by UserName, including the stored Password value.
                    // ID goes through Convert.ToInt32 before being widened back into the long
                    // property.
                    users = (from user in con.GetTable<User>().OrderBy(user => user.UserName)
                             select new UserDAL() { ID = Convert.ToInt32(user.ID), Admin = user.Admin, Login = user.Login, Password = user.Password, UserName = user.UserName, UserEmail = user.UserEmail, WorkflowUser = user.WorkflowUser, AzureADAccount = user.AzureADGuid, PortalCustomer = user.PortalCustomer == null ? false : (bool)user.PortalCustomer, PortalCustomerKingAdministratieCode = user.PortalCustomerKingAdministratieCode }).ToList();
                }
                catch
                {
                    throw;
                }

                return users;
            }
        }

        /// <summary>
        /// Returns the users with this ID as a list, which is empty when none match. Password,
        /// Login and Admin are not copied, so they stay null, false and false.
        /// </summary>
        public static List<UserDAL>GetUserNameAndEmailByID(long UserID)
        {
            List<UserDAL> userdetails = new List<UserDAL>();

            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    userdetails = (from user in con.GetTable<User>().Where(user => user.ID == UserID)
                                                 select new UserDAL() { ID = user.ID, UserName = user.UserName, UserEmail = user.UserEmail, WorkflowUser = user.WorkflowUser, AzureADAccount = user.AzureADGuid, PortalCustomer = user.PortalCustomer == null ? false : (bool)user.PortalCustomer, PortalCustomerKingAdministratieCode = user.PortalCustomerKingAdministratieCode }).ToList();
                }
                catch
                {
                    throw;
                }
            }
            return userdetails;
        }

        public static string GetUserNameByID(int UserID)
        {
            string username = "";

            using (DataContext con = DatabaseDAL.Context)
            {
                try
                {
                    // username starts as an empty string, but FirstOrDefault always overwrites it,
                    // so an unknown ID returns null rather than an empty string.
                    username = (from user in con.GetTable<User>().Where(user => user.ID == UserID) 
                                select user.UserName).FirstOrDefault();
                }
                catch
                {
                    throw;
                }
            }
            return username;
        }

        /// <summary>
        /// An ID of 0 inserts a new user. Any other ID updates the matching row. If no row matches,
        /// nothing is written and the method falls through to return 0.
        /// </summary>
        public static long SaveUser(UserDAL user, bool updatepassword)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                
                if (user.ID != 0)
                {
                    User dbuser = (from change in con.GetTable<User>().Where(change => change.ID == user.ID)
                                   select change).FirstOrDefault();

                    if (dbuser != null) 
                    {
                        dbuser.Admin = user.Admin;
                        dbuser.ID = user.ID;
                        dbuser.Login = user.Login;
                        // Name and email pass through the Left helper with lengths 50 and 100, the
                        // same lengths the insert branch uses.
                        dbuser.UserName = user.UserName.Left(50);
                        dbuser.UserEmail = user.UserEmail.Left(100);
                        dbuser.WorkflowUser = user.WorkflowUser;
                        dbuser.AzureADGuid =user.AzureADAccount;
                        dbuser.PortalCustomer = user.PortalCustomer;
                        dbuser.PortalCustomerKingAdministratieCode = user.PortalCustomerKingAdministratieCode;

                        // The password column changes only when updatepassword is true, so callers
                        // can save the other fields while the stored password stays as it is.
                        if (updatepassword)
                        {
                            dbuser.Password = user.Password;
                        }

                        con.SubmitChanges();
                        return user.ID;
                    }
                } 
                else 
                {
                    // Insert new user
                    User newuser = new User
                    {
                        Admin = user.Admin,
                        ID = user.ID,
                        Login = user.Login,
                        UserName = user.UserName.Left(50),
                        UserEmail = user.UserEmail.Left(100),
                        Password = user.Password,
                        WorkflowUser = user.WorkflowUser,
                        AzureADGuid = user.AzureADAccount,
                        PortalCustomer = user.PortalCustomer,
                        PortalCustomerKingAdministratieCode = user.PortalCustomerKingAdministratieCode
                    };

                    con.GetTable<User>().InsertOnSubmit(newuser);
                    con.SubmitChanges();
                    // The value returned is the entity's ID as it stands after SubmitChanges has
                    // run the insert.
                    return newuser.ID;
                }
            }
            return 0;
        }

        /// <summary>
        /// Returns true on every path: when a row was deleted, when no row matched, and when ID was
        /// 0. The result therefore does not tell callers whether anything was removed.
        /// </summary>
        public static bool DeleteUser(UserDAL user)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                if (user.ID != 0)
                {
                    User dbuser = (from change in con.GetTable<User>().Where(change => change.ID == user.ID) 
                                   select change).FirstOrDefault();
                    if (dbuser != null) 
                    {
                        con.GetTable<User>().DeleteOnSubmit(dbuser);
                        con.SubmitChanges();
                        return true;
                    }
                }
            }
            return true;
        }


        public static string AzureADAccountSetForUser(string AzureADAccount)
        {
            using (DataContext con = DatabaseDAL.Context)
            {
                // Returns the UserName of the first user whose AzureADGuid equals the argument, or
                // null when none does. A non-null result means some user already holds that value.
                string username = (from user in con.GetTable<User>().Where(user => user.AzureADGuid == AzureADAccount)
                               select user.UserName).FirstOrDefault();

                return username;
            }
        }
    }
}
