// Stands in for King's SOAP webservice (King Webservices 1 and 2) that SELVINIA.King.KingWebserviceV1
// and V2 call at http://<location>/<administratiecode>. It listens on 127.0.0.1 at the port it is
// given (the test fixture starts it) and answers the operations the program calls by acting on that
// administration's King database stand-in (ODBC DSN KingDataDigger_<administratiecode>):
//   LocksVerwijderen (the program's connection test): nothing is locked here, sqlcode 0;
//   OpenstaandePostWijzigen: the block flag of an open item (vwKMBCredOsp.OspIsGeblokkeerd);
//   OpenstaandePostOpmerkingWijzigen (2): the comment of an open item (tabOpenstaandePost.OspOpmerking);
//   JournaalpostVerwijderen (2): a journal entry (BoekGangNummer, JpNummer) with its lines and open items.
// An open item is the relation's (OspRksInvoer) invoice (OspFactuurNummer) in book year BoekjaarCode.
// The answer's sqlcode is 100 when nothing matches. Given access codes, it is a King Webservices 2
// server: each call must carry its operation's code in the SOAP header Toegangscode (test code:
// LocksVerwijderen; open items: the two OpenstaandePost operations; removal: JournaalpostVerwijderen),
// or it answers with a SOAP fault.
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace KingWebservice
{
    public sealed class KingWebserviceHost : IDisposable
    {
        private const string Ns = "http://localhost:8080/DemoFin";
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private readonly HttpListener listener = new HttpListener();
        private readonly Dictionary<string, string> accessCodes;

        /// <summary>
        /// Without access codes a King Webservices 1 server, with them a 2 server.
        /// </summary>
        public KingWebserviceHost(int port, string testCode = null, string openItemCode = null, string removalCode = null)
        {
            if (testCode != null)
                accessCodes = new Dictionary<string, string>
                {
                    ["LocksVerwijderen"] = testCode,
                    ["OpenstaandePostWijzigen"] = openItemCode,
                    ["OpenstaandePostOpmerkingWijzigen"] = openItemCode,
                    ["JournaalpostVerwijderen"] = removalCode
                };
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose() => listener.Close();

        private void Serve()
        {
            while (true)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                string body;
                try
                {
                    body = Answer(context.Request);
                }
                catch (Exception ex)
                {
                    context.Response.StatusCode = 500;
                    body = $"<s:Fault><faultcode>s:Client</faultcode><faultstring>{System.Security.SecurityElement.Escape(ex.Message)}</faultstring></s:Fault>";
                }
                byte[] reply = Encoding.UTF8.GetBytes($"<s:Envelope xmlns:s=\"{Soap.NamespaceName}\"><s:Body>{body}</s:Body></s:Envelope>");
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.OutputStream.Write(reply, 0, reply.Length);
                context.Response.Close();
            }
        }

        private string Answer(HttpListenerRequest request)
        {
            XDocument envelope = XDocument.Load(request.InputStream);
            XElement call = envelope.Root.Element(Soap + "Body").Elements().First();
            string operation = call.Name.LocalName;
            string Value(string name) => string.IsNullOrEmpty((string)call.Element(XName.Get(name, Ns))) ? null : (string)call.Element(XName.Get(name, Ns));
            if (accessCodes != null && (!accessCodes.TryGetValue(operation, out string code) || code == null || code != (string)envelope.Root.Element(Soap + "Header")?.Element(XName.Get("Toegangscode", Ns))))
                throw new UnauthorizedAccessException($"Ongeldige toegangscode voor {operation}");

            int found;
            using (var db = new OdbcConnection($"Dsn=KingDataDigger_{request.Url.AbsolutePath.Trim('/')}"))
            {
                db.Open();
                switch (operation)
                {
                    case "LocksVerwijderen":
                        found = 1;
                        break;
                    case "OpenstaandePostWijzigen":
                        const string openItem = " WHERE v.RksInvoer = ? AND v.OspFactuurNummer = ? AND EXISTS (SELECT 1 FROM KingSystem.tabOpenstaandePost o, KingSystem.tabBoekjaar b WHERE o.OspBjGID = b.BjGID AND b.Code = ? AND o.OspRksInvoer = v.RksInvoer AND o.OspFactuurNummer = v.OspFactuurNummer AND o.OspFactuurDatum = v.OspFactuurDatum)";
                        found = Count(db, "SELECT COUNT(*) FROM KingSystem.vwKMBCredOsp v" + openItem, Value("OspRksInvoer"), Value("OspFactuurNummer"), Value("BoekjaarCode"));
                        Execute(db, "UPDATE KingSystem.vwKMBCredOsp v SET v.OspIsGeblokkeerd = ?" + openItem, Value("OspIsGeblokkeerd") == "0" ? 0 : 1, Value("OspRksInvoer"), Value("OspFactuurNummer"), Value("BoekjaarCode"));
                        break;
                    case "OpenstaandePostOpmerkingWijzigen":
                        const string comment = " WHERE OspRksInvoer = ? AND OspFactuurNummer = ? AND OspBjGID IN (SELECT BjGID FROM KingSystem.tabBoekjaar WHERE Code = ?)";
                        found = Count(db, "SELECT COUNT(*) FROM KingSystem.tabOpenstaandePost" + comment, Value("OspRksInvoer"), Value("OspFactuurNummer"), Value("BoekjaarCode"));
                        Execute(db, "UPDATE KingSystem.tabOpenstaandePost SET OspOpmerking = ?" + comment, Value("OspOpmerking"), Value("OspRksInvoer"), Value("OspFactuurNummer"), Value("BoekjaarCode"));
                        break;
                    case "JournaalpostVerwijderen":
                        found = RemoveJournalPost(db, Value("BoekjaarCode"), Value("BoekGangNummer"), Value("JpNummer"));
                        break;
                    default:
                        throw new NotSupportedException($"Operatie {operation} wordt niet ondersteund");
                }
            }
            return $"<{operation}Response xmlns=\"{Ns}\"><sqlcode>{(found > 0 ? 0 : 100)}</sqlcode></{operation}Response>";
        }

        /// <summary>
        /// The entry's open items go with it; an invoice's open item stays while another entry
        /// still books it.
        /// </summary>
        private static int RemoveJournalPost(OdbcConnection db, string year, string boekGangNummer, string jpNummer)
        {
            object jpGid = Command(db, "SELECT p.JpGID FROM KingSystem.tabJournaalPost p, KingSystem.tabBoekingsGang g, KingSystem.tabBoekjaar b WHERE p.JpBoekGangGID = g.BoekGangGID AND g.BoekGangNummer = ? AND p.JpNummer = ? AND p.BoekDatum BETWEEN b.BjBeginDatum AND b.BjEindDatum AND b.Code = ?", new object[] { boekGangNummer, jpNummer, year }).ExecuteScalar();
            if (jpGid == null) return 0;
            Execute(db, "DELETE FROM KingSystem.tabOpenstaandePost WHERE OspBjGID IN (SELECT BjGID FROM KingSystem.tabBoekjaar WHERE Code = ?) AND EXISTS (SELECT 1 FROM KingSystem.tabJournaalRegel r WHERE r.JrJpGID = ? AND r.JrRksGID IS NULL AND r.JrRksInvoer = OspRksInvoer AND r.JrReferentie = OspFactuurNummer) AND NOT EXISTS (SELECT 1 FROM KingSystem.tabJournaalRegel r WHERE r.JrJpGID <> ? AND r.JrRksGID IS NULL AND r.JrRksInvoer = OspRksInvoer AND r.JrReferentie = OspFactuurNummer)", year, jpGid, jpGid);
            Execute(db, "DELETE FROM KingSystem.vwKMBCredOsp WHERE LaatsteJpGid = ?", jpGid);
            Execute(db, "DELETE FROM KingSystem.tabJournaalRegel WHERE JrJpGID = ?", jpGid);
            Execute(db, "DELETE FROM KingSystem.tabJournaalPost WHERE JpGID = ?", jpGid);
            return 1;
        }

        private static OdbcCommand Command(OdbcConnection db, string sql, object[] values)
        {
            var command = new OdbcCommand(sql, db);
            foreach (object value in values) command.Parameters.AddWithValue("?", value ?? DBNull.Value);
            return command;
        }

        private static int Count(OdbcConnection db, string sql, params object[] values) => Convert.ToInt32(Command(db, sql, values).ExecuteScalar());

        private static void Execute(OdbcConnection db, string sql, params object[] values) => Command(db, sql, values).ExecuteNonQuery();
    }
}
