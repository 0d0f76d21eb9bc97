/*
 * Server reply to a registration: the signed installation key and its refresh token.
 */
namespace SELVINIA.Licensing
{
    public class NewInstallationResponse
    {
        public string InstallatieKey { get; set; }
        public string VerversSleutel { get; set; }
    }
}
