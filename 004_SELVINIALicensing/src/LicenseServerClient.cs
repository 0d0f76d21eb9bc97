/*
 * Talks to the license server over HTTPS with JSON, both to register a new installation from a
 * license number and pin code and to trade a refresh token for a new installation key. Each
 * instance owns one HttpClient, whose base address is set in the constructor and which Dispose
 * releases. Both calls check the returned key with InstallationKey.TryParseLicenseFromLicenseToken
 * before reporting success, so only signature-checked keys reach the result objects. Transport
 * errors are not caught here.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using System.Net.NetworkInformation;
using System.Net.Http.Headers;
using System.Management;

namespace SELVINIA.Licensing
{
    public class LicenseServerClient : IDisposable
    {
        /// <summary>
        /// Name of the environment variable that overrides the server host.
        /// </summary>
        const string EnvironmentVariableCustomKLSUri = "ZALRADEX_KLS_URI";

        public readonly HttpClient _klsHttpClient;

        private Uri KingLicensingServiceUrl
        {
            get
            {
                // Read on each access, though the constructor is the only caller.
                var custom = Environment.GetEnvironmentVariable(EnvironmentVariableCustomKLSUri);
                if (!string.IsNullOrWhiteSpace(custom))
                {
                    if (Uri.TryCreate($"https://{custom}", UriKind.Absolute, out Uri customUri))
                    {
                        return customUri;
                    }
                    else
                    {
                        // An unusable value throws from the constructor rather than falling back
                        // to the built-in host.
                        throw new ArgumentException("The value in env variable ZALRADEX_KLS_URI is not a valid hostname");
                    }
                }


                return new Uri("https://licentie.vendor.example/");
            }
        }

        public LicenseServerClient()
        {
            _klsHttpClient = new HttpClient();
            _klsHttpClient.BaseAddress = KingLicensingServiceUrl;
        }

        public async Task<NewInstallationResult> TryToRegisterNewInstallationAsync(string licentieNummer, string pincode)
        {
            // The DNS host name is sent as the computer name. The fingerprint field gets
            // Environment.MachineName, one of the values KingLicensing accepts as the key's
            // audience.
            var computerNaam = Dns.GetHostName();

            var request = new NewInstallationRequest
            {
                SysteemVingerAfdruk = Environment.MachineName,
                LicentieCode = licentieNummer,
                Pincode = pincode,
                ComputerNaam = computerNaam,
            };

            var jsonContent = new StringContent(JsonConvert.SerializeObject(request), Encoding.UTF8, "application/json");
            // The leading slash resolves the path from the host root and drops any path in the
            // base address.
            var response = await _klsHttpClient.PostAsync("/api/Installatie/New", jsonContent);

            if (!response.IsSuccessStatusCode)
            {
                if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    // For a 400 response the server's body text becomes the reason; every other
                    // failure status gets a generic message.
                    return NewInstallationResult.Fail(await response.Content.ReadAsStringAsync() ?? "");
                }

                return NewInstallationResult.Fail("Onbekende fout");
            }

            var newInstallationResponse = JsonConvert.DeserializeObject<NewInstallationResponse>(await response.Content.ReadAsStringAsync());

            if (newInstallationResponse == null)
            {
                return NewInstallationResult.Fail("De licentie-server gaf een onbekend antwoord");
            }

            // The returned key must carry a valid signature, while the refresh token is passed on
            // unchecked.
            if (!InstallationKey.TryParseLicenseFromLicenseToken(newInstallationResponse.InstallatieKey, out InstallationKey installation))
            {
                return NewInstallationResult.Fail("De verkregen key is niet in orde.");
            }

            return NewInstallationResult.Success(newInstallationResponse.VerversSleutel, installation);
        }

        public async Task<RefreshExistingInstallationResult> RefreshInstallationAsync(string refreshToken)
        {
            var computerNaam = Dns.GetHostName();

            var request = new RefreshExistingInstallationRequest
            {
                VerversSleutel = refreshToken,
                ComputerNaam = computerNaam
            };

            var jsonContent = new StringContent(JsonConvert.SerializeObject(request), Encoding.UTF8, "application/json");
            var response = await _klsHttpClient.PostAsync("/api/Installatie/Refresh", jsonContent);

            if (!response.IsSuccessStatusCode)
            {
                // Every non-success status, 400 included, gets this one message, unlike
                // registration.
                return RefreshExistingInstallationResult.Fail("The refresh of the license did not succeed");
            }

            var refreshInstallationResponse = JsonConvert.DeserializeObject<RefreshExistingInstallationResponse>(await response.Content.ReadAsStringAsync());

            if (refreshInstallationResponse == null)
            {
                return RefreshExistingInstallationResult.Fail("The license server returned an invalid response");
            }

            // The new key is accepted only if its signature checks out against the certificate
            // key.
            if (!InstallationKey.TryParseLicenseFromLicenseToken(refreshInstallationResponse.InstallatieKey, out InstallationKey installation))
            {
                return RefreshExistingInstallationResult.Fail("The acquired installation key is not valid");
            }

            return RefreshExistingInstallationResult.Success(installation);
        }

        #region IDisposable Support

        private bool disposedValue;

        /// <summary>
        /// disposedValue makes a repeated Dispose a no-op; with disposing set to false nothing is
        /// released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    _klsHttpClient.Dispose();
                }

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
