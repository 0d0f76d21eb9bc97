/*
 * JSON request body that trades a refresh token for a new key, with the calling computer's host
 * name.
 */
namespace SELVINIA.Licensing
{
    public class RefreshExistingInstallationRequest
    {
        public string VerversSleutel { get; set; }
        public string ComputerNaam { get; set; }
    }
}
