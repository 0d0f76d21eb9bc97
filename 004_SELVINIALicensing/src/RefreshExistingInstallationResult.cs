/*
 * Result of a refresh. Success carries the checked new key and Fail only a reason. RefreshLicense
 * also returns Fail when the server call worked but writing the file did not.
 */
namespace SELVINIA.Licensing
{
    public class RefreshExistingInstallationResult
    {
        public bool Succeeded { get; set; }
        public string ReasonFailed { get; set; }

        public InstallationKey UpdatedInstallationKey { get; set; }

        public static RefreshExistingInstallationResult Success(InstallationKey updatedInstallationKey)
        {
            return new RefreshExistingInstallationResult
            {
                Succeeded = true,
                UpdatedInstallationKey = updatedInstallationKey
            };
        }

        public static RefreshExistingInstallationResult Fail(string reasonFailed)
        {
            return new RefreshExistingInstallationResult
            {
                Succeeded = false,
                ReasonFailed = reasonFailed
            };
        }
    }
}
