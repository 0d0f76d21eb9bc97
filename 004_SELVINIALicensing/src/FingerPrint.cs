using System;
using System.Linq;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;

namespace SELVINIA.Licensing
{
    /// <summary>
    /// Identifies this machine by its hardware: a SHA-256 hash (hex) of the physical addresses of
    /// its network adapters, sorted, so it stays the same when the machine is renamed.
    /// </summary>
    public sealed class FingerPrint
    {
        private static readonly Lazy<FingerPrint> lazy = new Lazy<FingerPrint>(() => new FingerPrint());

        public static FingerPrint Instance { get { return lazy.Value; } }

        public string Fingerprint { get; }

        private FingerPrint()
        {
            var addresses = NetworkInterface.GetAllNetworkInterfaces()
                .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                .Select(n => n.GetPhysicalAddress().ToString())
                .Where(a => a.Length > 0)
                .OrderBy(a => a, StringComparer.Ordinal);

            using (var sha = SHA256.Create())
            {
                var hash = sha.ComputeHash(Encoding.UTF8.GetBytes(string.Join(";", addresses)));
                Fingerprint = BitConverter.ToString(hash).Replace("-", "");
            }
        }
    }
}
