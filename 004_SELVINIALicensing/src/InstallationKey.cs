/*
 * Verifies a signed RS256 JWT installation key against the RSA public key of a certificate held in
 * code, and exposes the token's claims as read-only properties. TryParseLicenseFromLicenseToken is
 * the only way to get an instance. It builds the key through GetPublicKey and
 * TrimBeginAndEndFromPublicKey, decodes the token, and hands the JSON payload to the private
 * constructor, which copies the claims into fields through ParseLicenseFromJToken. Time claims are
 * stored as Unix seconds and turned into UTC DateTimeOffset values on each read, and IsExpired and
 * ShouldRefresh compare those values with the current clock.
 */
using Jose;
using Newtonsoft.Json.Linq;
using System;
using System.Security.Cryptography.X509Certificates;

namespace SELVINIA.Licensing
{
    public class InstallationKey
    {
        /// <summary>
        /// Unix epoch in UTC. The time properties add a claim's seconds to it, so a claim of 86400
        /// reads as one day after the epoch with offset zero.
        /// </summary>
        private static readonly DateTime epoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        /// <summary>
        /// The verified payload, kept from construction; its claims are read once into the fields
        /// below.
        /// </summary>
        private readonly JObject _jLicense;
        /// <summary>
        /// The token string as received; Key returns it, and KingLicensing writes it back to the
        /// license file after a refresh.
        /// </summary>
        private readonly string _installationKey;
        private string _issuer;
        private long _notBefore;
        private long _expiration;
        private long _refreshAfter;
        /// <summary>
        /// Unix seconds from the optional lvo claim; 0 stands for absent, and VerlooptOp then
        /// derives a value.
        /// </summary>
        private long _verlooptOp;
        private long _issuedAt;
        private string _licensedProduct;
        private string _licensedUserName;
        private string _licensedCode1;
        private string _licensedCode2;
        /// <summary>
        /// Numeric value of the f2ko claim, from which _licenseOptions is parsed.
        /// </summary>
        private long _rawLicenseOptions;
        private LicenseOptions _licenseOptions;
        private string _selviniaType;
        private string _audience;
        private string _extraFunctionalityCode;
        /// <summary>
        /// Stays 0 when the f2kmaxfiat claim is absent.
        /// </summary>
        private int _maxApprovers;

        public string Key
        {
            get => _installationKey;
        }

        public string Issuer
        {
            get => _issuer;
        }

        public DateTimeOffset NotBefore
        {
            get => epoch.AddSeconds(_notBefore);
        }

        public DateTimeOffset Expiration
        {
            get => epoch.AddSeconds(_expiration);
        }

        public DateTimeOffset IssuedAt
        {
            get => epoch.AddSeconds(_issuedAt);
        }

        public DateTimeOffset RefreshAfter
        {
            get => epoch.AddSeconds(_refreshAfter);
        }

        public DateTimeOffset VerlooptOp
        {
            get
            {
                // Example: iat of 1,000,000 with no lvo gives the epoch plus 1,000,000 seconds
                // plus 14 days. An lvo claim that is present with value 0 also takes this branch.
                if (_verlooptOp == 0)
                {
                    // this claim is not in the token, so assume 14 days after issueddate
                    return IssuedAt.AddDays(14);
                }

                return epoch.AddSeconds(_verlooptOp);
            }
        }

        public string LicensedProduct
        {
            get => _licensedProduct;
        }

        public string LicensedUsername
        {
            get => _licensedUserName;
        }

        public LicenseOptions Options
        {
            get => _licenseOptions;
        }

        public string SELVINIAType
        {
            get => _selviniaType;
        }

        public string Audience
        {
            get => _audience;
        }

        public string ExtraFunctionalityCode
        {
            get => _extraFunctionalityCode;
        }

        public int MaxApprovers
        {
            get => _maxApprovers;
        }

        /// <summary>
        /// Private, so instances exist only after TryParseLicenseFromLicenseToken has checked the
        /// signature.
        /// </summary>
        private InstallationKey(JObject jLicense, string installationKey)
        {
            _jLicense = jLicense;
            _installationKey = installationKey;

            ParseLicenseFromJToken(_jLicense);
        }

        private void ParseLicenseFromJToken(JObject jLicense)
        {
            _issuer = (string)jLicense["iss"];

            // exp, nbf, ra, iat and f2ko are cast directly, so each must be present as an integer.
            // A missing one makes the cast throw, and that exception leaves
            // TryParseLicenseFromLicenseToken, because parsing runs outside its try block.
            _expiration = (long)jLicense["exp"];
            _notBefore = (long)jLicense["nbf"];
            _refreshAfter = (long)jLicense["ra"];
            _verlooptOp = jLicense["lvo"] != null
                ? (long)jLicense["lvo"]
                : 0;
            _issuedAt = (long)jLicense["iat"];

            _licensedProduct = (string)jLicense["pn"];
            _licensedUserName = (string)jLicense["cn"];
            _licensedCode1 = "123";
            _licensedCode2 = "456";

            _selviniaType = (string)jLicense["f2ktype"];
            _audience = (string)jLicense["aud"];

            // Optional claims: when absent, the code stays null and the approver count stays 0.
            if (jLicense["f2kefc"] != null)
            {
                _extraFunctionalityCode = (string)jLicense["f2kefc"];
            }

            if (jLicense["f2kmaxfiat"] != null)
            {
                _maxApprovers = (int)jLicense["f2kmaxfiat"];
            }

            _rawLicenseOptions = (long)jLicense["f2ko"];

            // Enum.TryParse takes text, so the long is first formatted as a decimal string. A
            // numeric string is accepted even when it matches no named member, so only values the
            // enum cannot hold reach the throw.
            if (!Enum.TryParse(_rawLicenseOptions.ToString(), out _licenseOptions))
            {
                throw new ArgumentException("The f2ko claim in the license contains an invalid value");
            }
        }

        /// <summary>
        /// Try to parse the acquired license token and get the install key from it.
        /// </summary>
        public static bool TryParseLicenseFromLicenseToken(string installationKey, out InstallationKey installation)
        {
            // The certificate and its public key are rebuilt on every call.
            var publicKey = GetPublicKey().Key;

            string decodedJwt;

            try
            {
                // Checks the RS256 signature with the certificate's RSA key and returns the
                // payload JSON. A bad signature or input the library rejects as an argument error
                // yields false instead of an exception.
                decodedJwt = Jose.JWT.Decode(installationKey, publicKey, JwsAlgorithm.RS256);
            }
            catch (IntegrityException)
            {
                installation = null;
                return false;
            }
            catch (ArgumentException)
            {
                installation = null;
                return false;
            }

            // Only a signature-checked payload reaches this point. Malformed JSON or missing
            // claims throw from here instead of returning false.
            JObject jLicense = JObject.Parse(decodedJwt);

            installation = new InstallationKey(jLicense, installationKey);
            return true;
        }

        public bool IsExpired
        {
            // Uses >=, so the key counts as expired at exactly the exp second. ShouldRefresh uses
            // > and becomes true only after the ra second.
            get => System.DateTimeOffset.UtcNow >= Expiration;
        }

        public bool ShouldRefresh
        {
            get => System.DateTimeOffset.UtcNow > RefreshAfter;
        }

        /// <summary>
        /// Cuts the base64 body out of the PEM text. beginIndex points just past the BEGIN marker,
        /// and endIndex is one before the END marker, which drops the line break before it; Trim
        /// removes any remaining whitespace. If the END marker is missing, endIndex becomes -2 and
        /// Substring throws.
        /// </summary>
        private static string TrimBeginAndEndFromPublicKey(string publicKey)
        {
            string beginCertificate = "-----BEGIN CERTIFICATE-----";
            string endCertificate = "-----END CERTIFICATE-----";

            var base64Encoded = publicKey;

            var beginIndex = base64Encoded.IndexOf(beginCertificate, StringComparison.InvariantCultureIgnoreCase) + beginCertificate.Length;
            var endIndex = base64Encoded.IndexOf(endCertificate, StringComparison.InvariantCultureIgnoreCase) - 1;

            base64Encoded = base64Encoded.Substring(beginIndex, endIndex - beginIndex).Trim();

            return base64Encoded;
        }

        private static PublicKey GetPublicKey()
        {
            const string beginCertificate = "-----BEGIN CERTIFICATE-----";
            const string endCertificate = "-----END CERTIFICATE-----";

            const string base64Encoded =
                beginCertificate +
                @"
MIIGOzCCBCOgAwIBAgIUco706y9SK8w5S2BGa2TnlQTruFUwDQYJKoZIhvcNAQEL
BQAwgasxCzAJBgNVBAYTAk5MMRUwEwYDVQQIDAxadWlkLUhvbGxhbmQxHzAdBgNV
BAcMFkNhcGVsbGUgYWFuIGRlbiBJSnNzZWwxJTAjBgNVBAoMHFF1YWRyYW50IEF1
dG9tYXRpc2VyaW5nIEIuVi4xIDAeBgNVBAMMF1F1YWRyYW50IEF1dG9tYXRpc2Vy
aW5nMRswGQYJKoZIhvcNAQkBFgxpbmZvQGtpbmcuZXUwIBcNMjAwMTI5MTU1NDA4
WhgPNDc1NzEyMjUxNTU0MDhaMIGrMQswCQYDVQQGEwJOTDEVMBMGA1UECAwMWnVp
ZC1Ib2xsYW5kMR8wHQYDVQQHDBZDYXBlbGxlIGFhbiBkZW4gSUpzc2VsMSUwIwYD
VQQKDBxRdWFkcmFudCBBdXRvbWF0aXNlcmluZyBCLlYuMSAwHgYDVQQDDBdRdWFk
cmFudCBBdXRvbWF0aXNlcmluZzEbMBkGCSqGSIb3DQEJARYMaW5mb0BraW5nLmV1
MIICIjANBgkqhkiG9w0BAQEFAAOCAg8AMIICCgKCAgEA2EjSxOeLlMJpRY1O+N8z
ThEYssOUoPp24UAf5nW+XoLd9Ny9+WsYg+WgS949LyL96SncCe0V1PJlFu3XnsL9
AWn6Q/BYk5fUvyVOX8SFli3nuqip/bCyhCb+cRixLOOJUnVNVI95wHZ9Cnx1faSj
2Bzgwy4IL9upxdpwfSag2dlJMO5Fhzo672H6112XHgZjqSF/aqJQ2S9Y2Wtsc9OP
jGwM1RCJkSM+EELZDZoUnllXy1qprVP93TBQ/+P4vo4Dt31yYDVuESLKvYfqydoq
v1Qf4VUDp0u4bd2GJz9SiysSqBaDpgkdWbUYVZvfOZf1CotETdd64oM9nbWe539P
Me/qindBxUGuqLZx+NIQC9Ta1gx2MhtfgUZecaZbAR5R1zhHrUsV719tFQO50CRp
wVHRuz4AM0u3mOcygBfTBZrQH/50gD8N6QldymE+EZc9sV/NpAVoP31nJ/18wNKu
CRIsVX6IT/lZORMxH5tFaWfLyLU2Stpi54VQT3YAbXHlAXO07cWI7oLw5ivOv0MS
USIH3tJdPMaJVcJnf8Me4c8euIOQMyAWi6g1r/JiVKrSTLN42KjSjKMVjNQHNFJ0
a1Gmirt293yPwM42QEULZltItTMQbKTDRqCgdCYV1eEuFIgZT6YiqIHen1b9HYca
Cvi1tRCR2CbvsalsTwc5kv0CAwEAAaNTMFEwHQYDVR0OBBYEFOEM7p5s/lGpHubG
vxiHoh26gZkaMB8GA1UdIwQYMBaAFOEM7p5s/lGpHubGvxiHoh26gZkaMA8GA1Ud
EwEB/wQFMAMBAf8wDQYJKoZIhvcNAQELBQADggIBACMzx5EIZwB6ZCqysFZtXbc9
KO7oJ8J0e6bduJk5y3fmom4st7RNBMM//oDA/d6M5klL2P0BS/dVQBdxLKnyCvdJ
3wrcgw+lUdz1e01qBiKRdj2BNqG+oyvKByMD/UX04Aj1KZRlac4YxntDPjVNhh1x
GFP1RvWYihuW1gnGzmQisufxV/Zn9NpZg4re6kmim7sY518myB23jeyCrYEYAbEm
Tu6bBkeDTTlIzeYGgpKPGCFLIMr8WShmFDW1OWDm7dO0uYl/ROeBMrc1NMXcEZ50
bUWO3FM9EjSNA5PZmN1fqrpUQOvzii5RKGi0hRIEB5BdQjj5sv4/FGfybtNxrurd
rZ+cKQG2CzjCiXWLLJ2QMy/91hb8uGhFtlodC/dKvGcmUY3ow5o6SqYvIv8R82lG
Uh6Ez83GDxxKJ6zoOns/pA/cYUhwNpXB8k4zFJ9dzt936rM0HidwEaiQGQxs59dy
YZ2m44oKSCQXRAFkjaZM9PCg3/LAMz/2+6SWGkmq1img3WJpIFptSXu/5wo47SoI
Ote2joOJ20MDJOl9kRZOeYs+TXmMDdxk3QH/KvrWZwghzJGjNKvQNlO7xZ0RY3wx
FB+eDEA0qk1bWSCtHWGAKy+Jj+QS0NOCzhi9fqwm4ntt+cVMwvkx7DUXnLUpT30/
I+WyJdtaronGnhX5KNUP
" +
                endCertificate;

            // Convert.FromBase64String skips the line breaks left inside the body; the certificate
            // is loaded only to read its public key.
            var cert = new X509Certificate2(Convert.FromBase64String(TrimBeginAndEndFromPublicKey(base64Encoded)), "");

            return cert.PublicKey;
        }
    }
}
