using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Jose;
using SELVINIA.Common.Singletons;
using SELVINIA.Licensing;
using Xunit;

namespace SELVINIA.Tests.Licensing
{
    /// <summary>
    /// Starts the licence-server stand-in (stubs/LicenseServer, always refuses) on 127.0.0.1 and
    /// points the client at it through ZALRADEX_KLS_URI, as the program reads it. The stand-in's
    /// certificate is self-signed, so this test process accepts that one certificate (by its
    /// thumbprint) and no other; that only lets the client reach a server that refuses anyway.
    /// </summary>
    public sealed class LicenseServerFixture : IDisposable
    {
        private readonly Process _server;

        public LicenseServerFixture()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(root, "stubs", "LicenseServer")))
                root = Path.GetDirectoryName(root.TrimEnd('/', '\\'));

            _server = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(root, "stubs", "LicenseServer", "server.py") + "\" 0")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            });
            string[] started = _server.StandardOutput.ReadLine().Split(' ');
            string thumbprint = started[1];

            Environment.SetEnvironmentVariable("ZALRADEX_KLS_URI", "127.0.0.1:" + started[0]);
            // Mono's HttpClient (SocketsHttpHandler over SslStream) asks the ServicePointManager
            // callback only when its default TLS settings say so.
            object monoTls = Type.GetType("Mono.Security.Interface.MonoTlsSettings, Mono.Security")?.GetProperty("DefaultSettings").GetValue(null);
            monoTls?.GetType().GetProperty("UseServicePointManagerCallback").SetValue(monoTls, true);
            ServicePointManager.ServerCertificateValidationCallback =
                (sender, certificate, chain, errors) => certificate != null && certificate.GetCertHashString() == thumbprint;
        }

        public void Dispose()
        {
            ServicePointManager.ServerCertificateValidationCallback = null;
            Environment.SetEnvironmentVariable("ZALRADEX_KLS_URI", null);
            _server.Kill();
            _server.Dispose();
        }
    }

    /// <summary>
    /// The licence check of 004 as 008 Licensing.vb drives it: the two lines of the licence file go
    /// into KingLicensing, IsInstallationKeyValid() decides. No valid key exists here (only the
    /// licence server's private key signs one), so every token is signed with a key of the test's
    /// own and fails the RS256 check against the embedded certificate, which comes first.
    /// </summary>
    public class LicensingTests : IClassFixture<LicenseServerFixture>
    {
        private readonly string _licenseFile;

        public LicensingTests()
        {
            _licenseFile = Path.Combine(TestDatabase.NewFolder(), "Factuur2King20MU.lic");
            SELVINIAVersion.Instance.KingLicenseFile = _licenseFile;
        }

        /// <summary>
        /// A token with all the claims the parser needs, signed RS256 with a new key of the test's
        /// own (so with a signature the embedded certificate does not verify).
        /// </summary>
        private static string ForeignToken(string audience, DateTimeOffset notBefore, DateTimeOffset expires)
        {
            var claims = new System.Collections.Generic.Dictionary<string, object>
            {
                ["iss"] = "test",
                ["aud"] = audience,
                ["iat"] = notBefore.ToUnixTimeSeconds(),
                ["nbf"] = notBefore.ToUnixTimeSeconds(),
                ["exp"] = expires.ToUnixTimeSeconds(),
                ["ra"] = expires.AddDays(-7).ToUnixTimeSeconds(),
                ["pn"] = "Factuur2King",
                ["cn"] = "Test",
                ["f2ktype"] = "MU",
                ["f2ko"] = 511
            };
            using (var key = new RSACryptoServiceProvider(2048))
            {
                return JWT.Encode(claims, key, JwsAlgorithm.RS256);
            }
        }

        // The check at start. 008 reads the file only when it exists (otherwise its own
        // reason "Er is geen licentie geïnstalleerd", without 004); a file without both lines
        // reaches KingLicensing, which throws instead of giving a reason.
        [Fact]
        public void LicenseFileWithoutBothLinesThrows()
        {
            File.WriteAllText(_licenseFile, "");
            Assert.Throws<IndexOutOfRangeException>(() => new KingLicensing(File.ReadAllLines(_licenseFile)));

            File.WriteAllLines(_licenseFile, new[] { ForeignToken(Environment.MachineName, DateTimeOffset.UtcNow, DateTimeOffset.UtcNow.AddYears(1)) });
            Assert.Throws<IndexOutOfRangeException>(() => new KingLicensing(File.ReadAllLines(_licenseFile)));
        }

        // Broken signature; and tokens for another machine, not valid yet, or expired: the
        // signature check comes first, so they are refused there, with its reason, before the date,
        // machine and refresh rules; no refresh is asked and nothing is written.
        [Theory]
        [InlineData("broken signature", 0, 365)]
        [InlineData("another machine", 0, 365)]
        [InlineData("not valid yet", 10, 365)]
        [InlineData("expired", -365, -1)]
        public void TokenNotSignedByTheLicenseServerIsRefused(string kind, int validFromDays, int expiresInDays)
        {
            string audience = kind == "another machine" ? "OTHER-PC" : Environment.MachineName;
            string token = ForeignToken(audience, DateTimeOffset.UtcNow.AddDays(validFromDays), DateTimeOffset.UtcNow.AddDays(expiresInDays));
            File.WriteAllLines(_licenseFile, new[] { token, "refresh-token" });

            IsValidResult result = new KingLicensing(File.ReadAllLines(_licenseFile)).IsInstallationKeyValid();

            Assert.False(result.IsValid);
            Assert.Equal("The license is not valid.", result.ReasonInvalid);
            Assert.Null(result.Installation);
            Assert.False(InstallationKey.TryParseLicenseFromLicenseToken(token, out InstallationKey installation));
            Assert.Null(installation);
            Assert.Equal(new[] { token, "refresh-token" }, File.ReadAllLines(_licenseFile));
        }

        // A line that is no RS256 token at all (damaged file, or a token in another
        // algorithm) is not turned into a reason: the jose-jwt error leaves the check, and 008's
        // isValid does not catch it.
        [Fact]
        public void LineThatIsNoRs256TokenThrowsOutOfTheCheck()
        {
            string hs256 = JWT.Encode("{\"aud\":\"x\"}", new byte[32], JwsAlgorithm.HS256);

            Assert.ThrowsAny<JoseException>(() => new KingLicensing(new[] { "not a token", "refresh-token" }).IsInstallationKeyValid());
            Assert.ThrowsAny<JoseException>(() => new KingLicensing(new[] { hs256, "refresh-token" }).IsInstallationKeyValid());
        }

        // A token due for refresh asks the server, which refuses; the refresh fails with the
        // client's reason and the licence file is not rewritten. (IsInstallationKeyValid reaches
        // this only with a validly signed token; it then keeps a not yet expired key and refuses an
        // expired one with this reason.)
        [Fact]
        public async Task RefreshRefusedByTheServerFailsAndWritesNothing()
        {
            var licensing = new KingLicensing(new[] { "installation-token", "refresh-token" });

            RefreshExistingInstallationResult result = await licensing.RefreshLicense();

            Assert.False(result.Succeeded);
            Assert.Equal("The refresh of the license did not succeed", result.ReasonFailed);
            Assert.Null(result.UpdatedInstallationKey);
            Assert.False(File.Exists(_licenseFile));
        }

        // Installing a licence (code and PIN) as the install dialog does: the server refuses
        // with a 400 and its text is the reason; no key, no refresh token, no licence file.
        [Fact]
        public async Task InstallationRefusedByTheServerGivesItsReasonAndWritesNothing()
        {
            NewInstallationResult result;
            using (var client = new LicenseServerClient())
            {
                result = await client.TryToRegisterNewInstallationAsync("F2K-1234-5678", "4321");
            }

            Assert.False(result.Succeeded);
            Assert.StartsWith("De combinatie van licentiecode F2K-1234-5678", result.ReasonFailed);
            Assert.Null(result.InstallationKey);
            Assert.Null(result.RefreshToken);
            Assert.False(File.Exists(_licenseFile));
        }
    }
}
