// Stand-in for the floating-licence server (Factuur2KingService), which the program asks over .NET
// Remoting at tcp://<LicenseServerAddress>:19399/LicenseServer for a licence it renews every 30
// seconds. It holds the contract types the program uses and a server that always refuses: no
// licence is ever handed out. Start(port) serves it on this machine only.
using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Serialization;

namespace Factuur2KingService
{
    public class LicenseServer : MarshalByRefObject
    {
        /// <summary>
        /// Every machine is refused: all licences count as in use.
        /// </summary>
        public FloatingLicense GetLicense(string machineName)
        {
            throw new LicenseLimitException(0);
        }

        /// <summary>
        /// Serves the licence server at tcp://127.0.0.1:port/LicenseServer.
        /// </summary>
        public static void Start(int port)
        {
            var properties = new System.Collections.Hashtable { ["port"] = port, ["bindTo"] = "127.0.0.1", ["name"] = "LicenseServer" + port };
            ChannelServices.RegisterChannel(new TcpChannel(properties, null, null), false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(LicenseServer), "LicenseServer", WellKnownObjectMode.Singleton);
        }
    }

    /// <summary>
    /// A licence the server hands out: its end date, the number of users and the licensed
    /// options. This stand-in's server never hands one out.
    /// </summary>
    public class FloatingLicense : MarshalByRefObject
    {
        public DateTime expirydate { get; set; }
        public int maxusers { get; set; }
        public string LicenseOptions { get; set; }

        public void Renew()
        {
        }

        public void Release()
        {
        }
    }

    [Serializable]
    public class LicenseLimitException : Exception
    {
        public LicenseLimitException(int limit) : base("Alle licenties zijn in gebruik.")
        {
            Limit = limit;
        }

        protected LicenseLimitException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            Limit = info.GetInt32(nameof(Limit));
        }

        public int Limit { get; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(Limit), Limit);
        }
    }

    [Serializable]
    public class LicenseExpiredException : Exception
    {
        public LicenseExpiredException() : base("De licentie is verlopen.")
        {
        }

        protected LicenseExpiredException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
