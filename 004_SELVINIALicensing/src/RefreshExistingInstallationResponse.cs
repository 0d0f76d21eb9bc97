/*
 * Server reply to a refresh, holding only the new signed installation key.
 */
namespace SELVINIA.Licensing
{
    public class RefreshExistingInstallationResponse
    {
        public string InstallatieKey { get; set; }
    }
}
