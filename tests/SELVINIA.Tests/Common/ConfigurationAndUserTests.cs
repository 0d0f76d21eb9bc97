/*
 * Tests for KingConfig and for the user and login path, each on a fresh test database that the
 * constructor builds, since xUnit creates a new instance for every test. The first test gets the
 * default administration configuration, derives a named one from it, and stores fields, the last
 * invoice ID and the import status before reading them back. The second test saves a user with a
 * hashed password and grants that user rights on one configuration. It then checks that
 * LoggedInUser.Validate accepts only the matching password.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using Xunit;

namespace SELVINIA.Tests.Common
{
    public class ConfigurationAndUserTests
    {
        public ConfigurationAndUserTests()
        {
            TestDatabase.Create();
        }

        [Fact]
        public void AnAdministrationsConfigurationIsSavedReadAndKeepsItsImportState()
        {
            var model = new KingConfig();
            long defaultID = model.CreateOrGetDefaultConfigurationID();
            // A second call must return the same ID, so the default configuration is created once
            // and only fetched after that.
            Assert.Equal(defaultID, model.CreateOrGetDefaultConfigurationID());
            Assert.True(model.GetAdminKingConfigByID(defaultID).IsDefault);

            var config = model.CreateAdminConfiguration(defaultID, "TEST");
            Assert.False(config.IsDefault);
            config.LocatiePDFScanBestanden = "/king/import";
            config.KingDagboekCode = "70";
            model.SaveConfiguration(config, true);

            // These static setters are keyed only by the configuration ID; the read-back below
            // checks that they changed the same row as SaveConfiguration.
            KingConfig.SaveLastInvoiceID(config.ID, 42);
            var started = new DateTime(2026, 12, 1, 9, 30, 0);
            KingConfig.SaveImportInProgressStatus(config.ID, true, started);

            var stored = model.GetAdminKingConfigByID(config.ID);
            Assert.Equal(new[] { "TEST", "/king/import", "70" }, new[] { stored.AdministratieCode, stored.LocatiePDFScanBestanden, stored.KingDagboekCode });
            Assert.Equal(42, stored.LastInvoiceID);
            Assert.True(stored.ImportInProgress);
            Assert.Equal(started, stored.ImportStartDateTime);
        }

        /// <summary>
        /// Builds the stored form of a password: SHA-1 over the UTF-8 bytes of the password
        /// followed directly by the user name, with no separator, encoded as Base64.
        /// </summary>
        private static string Hash(string password, string userName)
        {
            // As SaveUserConfiguration.vb stores a new user's password.
            using (var sha = new SHA1CryptoServiceProvider())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(password + userName)));
        }

        [Fact]
        public void AUserWithRightsPerAdministrationLogsInOnlyWithTheRightPassword()
        {
            // Only the new configuration's ID is kept, because the rights row below is tied to it.
            var kingConfigID = new KingConfig().CreateAdminConfiguration(0, "TEST").ID;
            long userID = User.SaveUser(new User { UserName = "piet", UserEmail = "piet@example.nl", Password = Hash("geheim", "piet"), Login = true }, true);
            var rights = new KingConfigUserRight { UserID = userID, KingConfigID = kingConfigID, AccessAdministration = true, SendToKing = true, OwnInvoicesOnly = false };
            rights.SaveUserAccessForConfig(rights);

            var stored = new KingConfigUserRight().GetConfigUserRightsByID(userID, kingConfigID);
            Assert.True(stored.AccessAdministration);
            Assert.True(stored.SendToKing);

            // Validate takes the user name and the plain TempPassword from the LoggedInUser
            // singleton, so both are set before each call.
            LoggedInUser.Instance.UserName = "piet";
            LoggedInUser.Instance.TempPassword = "geheim";
            var login = LoggedInUser.Validate();
            Assert.Equal(userID, login.UserID);
            Assert.True(login.AllowedLogin);

            // A wrong password is reported as a result whose UserID is -1, not as an exception or
            // a null.
            LoggedInUser.Instance.TempPassword = "fout";
            Assert.Equal(-1, LoggedInUser.Validate().UserID);
        }
    }
}
