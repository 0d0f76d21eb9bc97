/*
 * Result of TryToRegisterNewInstallationAsync. Success carries the checked key and the refresh
 * token the server returned, and Fail carries only a reason; each factory leaves the other side's
 * fields null.
 */
namespace SELVINIA.Licensing
{
    public class NewInstallationResult
    {
        public bool Succeeded { get; set; }
        public string ReasonFailed { get; set; }

        public string RefreshToken { get; set; }
        public InstallationKey InstallationKey { get; set; }

        public static NewInstallationResult Success(string refreshToken, InstallationKey installationKey)
        {
            return new NewInstallationResult
            {
                Succeeded = true,
                InstallationKey = installationKey,
                RefreshToken = refreshToken
            };
        }

        public static NewInstallationResult Fail(string reasonFailed)
        {
            return new NewInstallationResult
            {
                Succeeded = false,
                ReasonFailed = reasonFailed
            };
        }
    }
}
