/*
 * Exposes one KingInstallLicenseForm, created once when the type is initialized and shared by
 * every ResourceWrapper instance.
 */
using SELVINIA.Licensing.WPF.Resources;

namespace SELVINIA.Licensing.WPF
{
    public class ResourceWrapper
    {
        private static KingInstallLicenseForm _encryptedLicenseInstallForm = new KingInstallLicenseForm();

        public KingInstallLicenseForm KingInstallLicenseForm { get => _encryptedLicenseInstallForm; }
    }
}
