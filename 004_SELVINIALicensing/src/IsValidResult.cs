/*
 * Result of KingLicensing's check: Fail sets IsValid to false with a reason and no installation,
 * while Valid sets it to true with the installation and no reason.
 */
namespace SELVINIA.Licensing
{
    public class IsValidResult
    {
        public bool IsValid { get; set; }
        public string ReasonInvalid { get; set; }

        public InstallationKey Installation { get; set; }

        public static IsValidResult Fail(string reasonInvalid)
        {
            return new IsValidResult
            {
                IsValid = false,
                ReasonInvalid = reasonInvalid
            };
        }

        public static IsValidResult Valid(InstallationKey installation)
        {
            return new IsValidResult
            {
                IsValid = true,
                Installation = installation
            };
        }
    }
}
