/*
 * Decides whether the stored installation key may be used on this machine, and refreshes it
 * through the license server when it is expired or due for refresh. The constructor takes the
 * license file's lines, key first and refresh token second. IsInstallationKeyValid verifies the
 * key and checks its dates and audience, calling RefreshLicense when needed. RefreshLicense asks
 * LicenseServerClient for a new key and writes it back to the file in the same two-line layout.
 */
using System;
using System.IO;
using System.Threading.Tasks;

namespace SELVINIA.Licensing
{
    public class KingLicensing
    {
        private readonly string _installationToken;
        private InstallationKey _installation;
        private string _refreshToken;

        public KingLicensing(string[] licenseFile)
        {
            // Needs at least two elements; a shorter array throws IndexOutOfRangeException.
            _installationToken = licenseFile[0];
            _refreshToken = licenseFile[1];
        }

        public IsValidResult IsInstallationKeyValid()
        {
            if (!InstallationKey.TryParseLicenseFromLicenseToken(_installationToken, out InstallationKey installation))
            {
                return IsValidResult.Fail("The license is not valid.");
            }

            if (installation.IsExpired || installation.ShouldRefresh)
            {
                // Blocks until the refresh finishes. Task.Run starts the async method on the
                // thread pool, so its awaits need not resume on the caller's synchronization
                // context. Exceptions from the HTTP client surface here.
                var result = Task.Run(() => RefreshLicense()).GetAwaiter().GetResult();

                if (!result.Succeeded)
                {
                    // A failed refresh is tolerated while the key has not expired, so
                    // ShouldRefresh alone never invalidates it. This return comes before the
                    // NotBefore and Audience checks below.
                    if (!installation.IsExpired)
                    {
                        return IsValidResult.Valid(installation);
                    }

                    return IsValidResult.Fail(result.ReasonFailed);
                }

                // The checks below apply to the refreshed key, while _installationToken keeps the
                // token given to the constructor.
                installation = result.UpdatedInstallationKey;
            }

            if (installation.NotBefore > DateTimeOffset.UtcNow)
            {
                return IsValidResult.Fail("This license will be valid in the future");
            }

            // The audience must equal either the machine name or the fingerprint; a null aud claim
            // makes Equals throw.
            if (!installation.Audience.Equals(Environment.MachineName)
                && !installation.Audience.Equals(FingerPrint.Instance.Fingerprint))
            {
                return IsValidResult.Fail(
                    "This license was activated on a different system. Contact support to revoke the old installation.");
            }

            return IsValidResult.Valid(installation);
        }

        public async Task<RefreshExistingInstallationResult> RefreshLicense()
        {
            RefreshExistingInstallationResult result;
            using (LicenseServerClient licenseServerClient = new LicenseServerClient())
            {
                result = await licenseServerClient.RefreshInstallationAsync(_refreshToken);
            }

            if (!result.Succeeded)
            {
                return result;
            }
            else
            {
                try
                {
                    UpdateInstallationKeyInFile(result.UpdatedInstallationKey);
                }
                catch (IOException)
                {
                    // Only an IOException becomes a failed result, and by this point the
                    // server-side refresh has already succeeded.
                    return RefreshExistingInstallationResult.Fail("Error writing new installationKey to file " + Common.Singletons.SELVINIAVersion.Instance.KingLicenseFile);
                }
            }

            return result;
        }

        private void UpdateInstallationKeyInFile(InstallationKey installationKey)
        {
            // Same layout the constructor reads: the new key on the first line and the unchanged
            // refresh token on the second. WriteAllLines replaces the whole file.
            var fileContents = new string[]
            {
                installationKey.Key,
                _refreshToken
            };

            System.IO.File.WriteAllLines(Common.Singletons.SELVINIAVersion.Instance.KingLicenseFile, fileContents);
        }
    }
}
