/*
 * Models an application user whose property setters trim text, re-run per-field checks through
 * IsNameValid and raise change notifications. The checks on email, Azure AD account, password and
 * administration code depend on the WorkflowUser and PortalCustomer flags and on the
 * InvoicePortalLicense singleton. When a flag changes, its setter assigns those dependent
 * properties to themselves so their checks run again. The two flags are kept mutually exclusive:
 * setting either to true clears the other. Static methods copy between User and UserDAL rows for
 * loading, saving and deleting.
 */
using SELVINIA.DAL;
using SELVINIA.Helpers;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.Common.Model
{
    public class User : ObjectBase
    {
        /// <summary>
        /// Tracks if our model has been changed
        /// </summary>
        [DefaultValue(false)]
        private bool _isDirty;

        /// <summary>
        /// Runs every field check once while all fields still hold their initial null or false
        /// values, so each field has been checked before any property is assigned.
        /// </summary>
        public User()
        {
            AreFieldsValid();
        }

        /// <summary>
        /// Gets and sets if our model has already been changed..
        /// </summary>
        public bool isDirty
        {
            get { return _isDirty; }
            set { _isDirty = value; }
        }

        public FullyObservableCollection<KingConfig> KingConfigCollection { get; set; }


        //validates all fields
        private void AreFieldsValid()
        {
            // The last argument is a condition taken from other properties: the email check uses
            // WorkflowUser and the password check uses PortalCustomer, and both are false in a new
            // instance.
            IsNameValid("UserName", UserName);
            IsNameValid("UserEmail", UserEmail, false, WorkflowUser);
            IsNameValid("Password", Password, false, PortalCustomer);
        }

        public long ID { get; set; }

        private string _userName;
        /// <summary>
        /// Sets or gets the username
        /// </summary>
        public string UserName
        {
            get
            {
                return _userName;
            }
            set
            {
                // Non-blank input is trimmed, so "  admin  " becomes "admin"; null, empty and
                // all-whitespace values are stored as given.
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _userName = value.Trim();
                }
                else
                {
                    _userName = value;
                }
                // The check reads the stored, trimmed value rather than the raw argument, and its
                // return value is discarded.
                _ = IsNameValid("UserName", UserName);
                OnPropertyChanged("UserName");
            }
        }

        private string _userEmail;
        /// <summary>
        /// Sets or gets the UserEmail
        /// </summary>
        public string UserEmail
        {
            get
            {
                return _userEmail;
            }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _userEmail = value.Trim();
                }
                else
                {
                    _userEmail = value;
                }
                // Runs again whenever WorkflowUser or PortalCustomer changes, because both of
                // those setters assign UserEmail to itself.
                IsNameValid("UserEmail", UserEmail, false, WorkflowUser);

                OnPropertyChanged("UserEmail");
            }
        }

        private string _password;
        /// <summary>
        /// Sets or gets the Password
        /// </summary>
        public string Password
        {
            get { return _password; }
            set
            {
                _password = value;
                // The password is not trimmed; its check depends on PortalCustomer and runs again
                // from that flag's setter.
                IsNameValid("Password", Password, false, PortalCustomer);
                OnPropertyChanged("Password");
            }
        }
        private bool _login;
        /// <summary>
        /// Sets or gets the Login-rights
        /// </summary>
        public bool Login
        {
            get { return _login; }
            set
            {
                _login = value;
                OnPropertyChanged("Login");
            }
        }

        private bool _admin;
        /// <summary>
        /// Sets or gets the Admin-rights
        /// </summary>
        public bool Admin
        {
            get { return _admin; }
            set
            {
                _admin = value;
                OnPropertyChanged("Admin");
            }
        }

        private bool _workflowuser;

        public bool WorkflowUser
        {
            get { return _workflowuser; }
            set
            {
                _workflowuser = value;
                // Inside the setter the method name is "set_WorkflowUser", and removing the first
                // four characters leaves "WorkflowUser" for the notification.
                string propname = System.Reflection.MethodBase.GetCurrentMethod().Name.Remove(0, 4);
                OnPropertyChanged(propname);
                // These self-assignments re-run the email and Azure AD account setters so their
                // checks see the new flag; this depends on the backing field being written first.
                UserEmail = UserEmail;
                AzureADAccount = AzureADAccount;
                if (value)
                {
                    // This runs the PortalCustomer setter with false, which does not touch
                    // WorkflowUser, so the two setters do not call each other in a loop.
                    PortalCustomer = false;
                    PortalCustomerKingAdministratieCode = "";
                }
                else
                {
                    // Assigning the code to itself re-runs its check without changing the value.
                    PortalCustomerKingAdministratieCode = PortalCustomerKingAdministratieCode;
                }
            }

        }

        private string _AzureADAccount;
        /// <summary>
        /// Sets or gets the Azure AD account
        /// </summary>
        public string AzureADAccount
        {
            get { return _AzureADAccount; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _AzureADAccount = value.Trim();
                }
                else
                {
                    _AzureADAccount = value;
                }
                // Both calls use the same condition: the InvoicePortalLicense flag is set and the
                // user is a workflow user or a portal customer. The first call receives UserName
                // and the argument as passed, before trimming.
                AzureADAccountAlreadySet(UserName, value, Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && (WorkflowUser || PortalCustomer));
                IsNameValid("AzureADAccount", AzureADAccount, false, (Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && (WorkflowUser || PortalCustomer)));
                OnPropertyChanged("AzureADAccount");
            }

        }

        private bool _portalCustomer = false;

        public bool PortalCustomer
        {
            get { return _portalCustomer; }
            set
            {
                _portalCustomer = value;
                // Turns "set_PortalCustomer" into "PortalCustomer" for the notification.
                string propname = System.Reflection.MethodBase.GetCurrentMethod().Name.Remove(0, 4);
                OnPropertyChanged(propname);
                UserEmail = UserEmail;
                AzureADAccount = AzureADAccount;
                // The email, Azure AD account and password checks all depend on this flag, so each
                // is assigned to itself after the backing field is written.
                Password = Password;
                if (value)
                {
                    // Keeps the flags exclusive. The WorkflowUser setter with false only re-checks
                    // its dependents and reassigns the code, so no loop occurs.
                    WorkflowUser = false;
                }

                PortalCustomerKingAdministratieCode = PortalCustomerKingAdministratieCode;
            }
        }

        private string _PortalCustomerKingAdministratieCode;
        /// <summary>
        /// Sets or gets the administration code of a portal customer
        /// </summary>
        public string PortalCustomerKingAdministratieCode
        {
            get { return _PortalCustomerKingAdministratieCode; }
            set
            {
                _PortalCustomerKingAdministratieCode = value;

                // The license condition applies only when the user is a portal customer; the value
                // is stored untrimmed.
                _ = IsNameValid("PortalCustomerKingAdministratieCode", PortalCustomerKingAdministratieCode, false, (Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && PortalCustomer));


                OnPropertyChanged("PortalCustomerKingAdministratieCode");
            }
        }

        public SELVINIA.Helpers.FullyObservableCollection<KingConfigUserRight> UserConfigRightsCollection { get; set; }

        public static List<User> GetUsers()
        {
            List<User> UsersList = new List<User>();
            try
            {
                var result = UserDAL.GetUsers();

                // The initializer order matters because the setters interact. PortalCustomer is
                // assigned after WorkflowUser, so a row with both flags true ends with
                // WorkflowUser false. The code is assigned last, so the clearing done by
                // WorkflowUser=true does not wipe the loaded value.
                UsersList = result.Select(x => new User
                {
                    ID = x.ID,
                    Admin = x.Admin,
                    Login = x.Login,
                    Password = x.Password,
                    UserEmail = x.UserEmail,
                    UserName = x.UserName,
                    WorkflowUser = x.WorkflowUser,
                    AzureADAccount = x.AzureADAccount,
                    PortalCustomer = x.PortalCustomer,
                    PortalCustomerKingAdministratieCode = x.PortalCustomerKingAdministratieCode
                }).ToList();

                return UsersList;
            }
            catch (Exception ex)
            {
                // On failure the message goes to the console and the list is returned as it stood,
                // which is empty because the assignment above did not complete.
                Console.WriteLine(ex.Message);
            }
            return UsersList;
        }

        public static string GetUserNameByID(int UserID)
        {
            // Passes straight through to the DAL with no error handling, unlike GetUsers.
            return UserDAL.GetUserNameByID(UserID);

        }

        public static User GetUserNameAndEmailByID(Int64 UserID)
        {

            User user = new User();
            try
            {
                // When no row matches, ?? supplies a fresh User. Only identity, email, flags,
                // account and code are copied, so Admin, Login and Password keep their defaults.
                user = UserDAL.GetUserNameAndEmailByID(UserID).Select(x => new User
                {
                    ID = x.ID,
                    UserEmail = x.UserEmail,
                    UserName = x.UserName,
                    WorkflowUser = x.WorkflowUser,
                    AzureADAccount = x.AzureADAccount,
                    PortalCustomer = x.PortalCustomer,
                    PortalCustomerKingAdministratieCode = x.PortalCustomerKingAdministratieCode
                }).FirstOrDefault() ?? new User();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            // Turns a missing email into an empty string; this also covers the exception and
            // no-match paths, where ID stays 0.
            if (user.UserEmail == null)
            {
                user.UserEmail = "";
            }
            return user;
        }



        public static Int64 SaveUser(User user, bool updatepassword)
        {
            // Copies every stored field into a UserDAL; updatepassword is passed on unchanged and
            // the Int64 result of UserDAL.SaveUser is returned as is.
            UserDAL _User = new UserDAL
            {
                Admin = user.Admin,
                ID = user.ID,
                Login = user.Login,
                UserName = user.UserName,
                UserEmail = user.UserEmail,
                Password = user.Password,
                WorkflowUser = user.WorkflowUser,
                AzureADAccount = user.AzureADAccount,
                PortalCustomer = user.PortalCustomer,
                PortalCustomerKingAdministratieCode = user.PortalCustomerKingAdministratieCode
            };


            return UserDAL.SaveUser(_User, updatepassword);
        }

        public static bool DeleteUser(User user)
        {
            // Only the ID is copied for deletion; the bool from UserDAL.DeleteUser is returned
            // directly.
            UserDAL _User = new UserDAL
            {
                ID = user.ID
            };
            return UserDAL.DeleteUser(_User);
        }
    }
}
