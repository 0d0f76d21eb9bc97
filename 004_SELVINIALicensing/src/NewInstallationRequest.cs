/*
 * JSON request body for registering a new installation; the property names are sent as written.
 */
namespace SELVINIA.Licensing
{
    public class NewInstallationRequest
    {
        public string SysteemVingerAfdruk { get; set; }
        public string Pincode { get; set; }
        public string LicentieCode { get; set; }
        public string ComputerNaam { get; set; }
    }
}
