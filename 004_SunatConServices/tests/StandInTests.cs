/*
 * Drives the built program end to end against a local Python server, tax_authority.py, which
 * answers the program's web-service calls. TaxAuthority is an xUnit class fixture, so it is
 * created once for all StandInTests tests and disposed after them. Its constructor starts the
 * server, points the program's HTTPS traffic at it through HTTPS_PROXY and SSL_CERT_FILE, and
 * makes a signing certificate. Make writes a UBL document into Dir, Run passes it to the program
 * and returns the .xml.out response, and AssertAccepted checks that response together with the CDR
 * file written beside it.
 */
using System.Diagnostics;
using Xunit;

namespace SunatConServices.Tests
{
    /// <summary>Starts stubs/tax_authority.py on a free port for the tests of the class.</summary>
    public sealed class TaxAuthority : IDisposable
    {
        /// <summary>
        /// The server is started with exactly these credentials (--user), so a Run with the default
        /// password is accepted and any other password is refused.
        /// </summary>
        public const string User = "20100000001MODDATOS", Password = "moddatos";
        /// <summary>
        /// Client id, secret, user and password. They are joined with ':' for the server and
        /// appended as trailing program arguments for model S6.
        /// </summary>
        public static readonly string[] Gre = { "cid", "csecret", User, Password };
        public readonly Dictionary<string, string> Env = new Dictionary<string, string>();
        /// <summary>
        /// One folder serves the whole class. Each test uses distinct document names, so their
        /// outputs in Dir/out do not collide.
        /// </summary>
        public readonly string Dir = TestKit.NewDir();
        private readonly Process stub;
        private readonly string pfx;

        public TaxAuthority()
        {
            // Climbs from the test output folder until one of its ancestors holds
            // stubs/tax_authority.py.
            string root = AppContext.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "stubs", "tax_authority.py"))) root = Path.GetDirectoryName(root);
            int port = TestKit.FreePort();
            string ca = Path.Combine(Dir, "ca.pem");
            // A summary ticket stays at 98 for 7 s: past the program's 5-second wait, within two.
            var psi = new ProcessStartInfo("python3") { RedirectStandardOutput = true };
            // The same ca path goes to the server and into SSL_CERT_FILE below, so the program's
            // TLS checks use that file.
            foreach (string a in new[] { Path.Combine(root, "stubs", "tax_authority.py"), "--port", port.ToString(), "--ca-file", ca,
                "--user", User + ":" + Password, "--gre", string.Join(":", Gre), "--delay", "7" }) psi.ArgumentList.Add(a);
            stub = Process.Start(psi);
            // Blocks until the server prints its first line, which must contain "listening", so
            // that no test starts before it is up.
            Assert.Contains("listening", stub.StandardOutput.ReadLine());
            // With HTTPS_PROXY set, the program's HTTPS requests are sent through the local server
            // whatever host names they target.
            Env["HTTPS_PROXY"] = "http://127.0.0.1:" + port;
            Env["SSL_CERT_FILE"] = ca;
            pfx = TestKit.MakePfx(Dir);
        }

        /// <summary>Runs the program on a document made in Dir and returns its .xml.out.</summary>
        public string Run(string model, string opcWS, string idCBaja, string file, string password = Password, string ose = "SUNAT", string env = "D")
        {
            // The order follows Program.Main: model, environment, user, password, provider,
            // lRevDev, document path, output folder, pfx, its password (MakePfx's default 123456),
            // opcWS, IdCBaja and Consola.
            var args = new List<string> { model, env, User, password, ose, "false", Path.Combine(Dir, file), Path.Combine(Dir, "out"),
                pfx, "123456", opcWS, idCBaja, "false" };
            // Only model S6 takes the four GRE credentials, as trailing arguments.
            if (model == "S6") args.AddRange(Gre);
            Directory.CreateDirectory(Path.Combine(Dir, "out"));
            TestKit.Run(Env, args.ToArray());
            // The response is named after the document, for example 20100000001-01-F001-1.xml
            // gives out/20100000001-01-F001-1.xml.out.
            return File.ReadAllText(Path.Combine(Dir, "out", Path.GetFileNameWithoutExtension(file) + ".xml.out"));
        }

        public string Make(string file, string root, string id, string body)
        {
            // The issuer element depends on the root: Retention uses AgentParty, DespatchAdvice
            // uses DespatchSupplierParty, and anything else uses AccountingSupplierParty. Its ID
            // matches the first eleven characters of User.
            string party = root == "Retention" ? "AgentParty" : root == "DespatchAdvice" ? "DespatchSupplierParty" : "AccountingSupplierParty";
            return TestKit.MakeUbl(Dir, file, root, id, body + "<cac:" + party + "><cac:Party><cac:PartyIdentification><cbc:ID>20100000001</cbc:ID>"
                + "</cac:PartyIdentification></cac:Party></cac:" + party + ">");
        }

        /// <summary>
        /// Returns the trimmed text between the first &lt;tag&gt; and the next &lt;/tag&gt;. It
        /// throws IndexOutOfRangeException when the tag is absent, and it does not match a tag that
        /// carries attributes.
        /// </summary>
        public static string Tag(string xml, string tag) =>
            xml.Split("<" + tag + ">")[1].Split("</" + tag + ">")[0].Trim();

        public void AssertAccepted(string xmlOut, string cdrName)
        {
            Assert.Equal("False", Tag(xmlOut, "HasError"));
            Assert.Equal("0", Tag(xmlOut, "Code"));
            Assert.Equal(cdrName, Tag(xmlOut, "CDRFile"));
            // The CDR file itself must also hold response code 0, not just the .xml.out summary.
            Assert.Contains("<cbc:ResponseCode>0</cbc:ResponseCode>", File.ReadAllText(Path.Combine(Dir, "out", cdrName)));
        }

        public void Dispose()
        {
            // WaitForExit after Kill ensures the server is gone before its folder is deleted.
            stub.Kill();
            stub.WaitForExit();
            Directory.Delete(Dir, true);
        }
    }

    public class StandInTests : IClassFixture<TaxAuthority>
    {
        private const string Invoice = "<cbc:InvoiceTypeCode>01</cbc:InvoiceTypeCode>";
        private readonly TaxAuthority sunat;

        public StandInTests(TaxAuthority sunat) { this.sunat = sunat; }

        [Fact]
        public void InvoiceAndCreditNoteAreAcceptedWithTheirCdr()
        {
            sunat.Make("20100000001-01-F001-1.xml", "Invoice", "F001-1", Invoice);
            // S1 with opcWS E sends the document and must return the CDR named with an R- prefix.
            sunat.AssertAccepted(sunat.Run("S1", "E", "", "20100000001-01-F001-1.xml"), "R-20100000001-01-F001-1.xml");
            sunat.Make("20100000001-07-FC01-1.xml", "CreditNote", "FC01-1", "");
            sunat.AssertAccepted(sunat.Run("S1", "E", "", "20100000001-07-FC01-1.xml"), "R-20100000001-07-FC01-1.xml");
        }

        [Fact]
        public void VoidedListIsPendingThenItsTicketGivesTheCdr()
        {
            sunat.Make("20100000001-RA-20240115-1.xml", "VoidedDocuments", "RA-20240115-1", "");
            // With model SE and opcWS E the list is only queued. The server holds the ticket at
            // status 98 for 7 seconds, longer than the program waits.
            string pending = sunat.Run("SE", "E", "", "20100000001-RA-20240115-1.xml");
            Assert.Equal("False", TaxAuthority.Tag(pending, "HasError"));
            Assert.Equal("98", TaxAuthority.Tag(pending, "Status"));
            string ticket = TaxAuthority.Tag(pending, "IDCBaja");

            // Querying with C and the ticket comes after the 5-second wait of the first run, so
            // the 7-second delay has elapsed and the CDR is ready.
            string done = sunat.Run("SE", "C", ticket, "20100000001-RA-20240115-1.xml");
            sunat.AssertAccepted(done, "R-20100000001-RA-20240115-1.xml");
            Assert.Equal(ticket, TaxAuthority.Tag(done, "IDCBaja"));
        }

        [Fact]
        public void CdrQueryReturnsTheCdrKeptForTheInvoice()
        {
            sunat.Make("20100000001-01-F001-2.xml", "Invoice", "F001-2", Invoice);
            sunat.Run("S1", "E", "", "20100000001-01-F001-2.xml");
            // Deleting the CDR ensures that the one checked next was written by the query, not
            // left over from the send.
            File.Delete(Path.Combine(sunat.Dir, "out", "R-20100000001-01-F001-2.xml"));
            // The query runs with environment P and passes the document's series-number as
            // IdCBaja.
            sunat.AssertAccepted(sunat.Run("S1", "C", "20100000001-01-F001-2", "20100000001-01-F001-2.xml", env: "P"), "R-20100000001-01-F001-2.xml");
        }

        [Fact]
        public void DispatchGuideIsSentThroughTheRestApiAndItsTicketGivesTheCdr()
        {
            sunat.Make("20100000001-09-T001-1.xml", "DespatchAdvice", "T001-1", "<cbc:DespatchAdviceTypeCode>09</cbc:DespatchAdviceTypeCode>");
            // S6 goes through the REST API with the GRE credentials, and its response carries a
            // Ticket.
            string sent = sunat.Run("S6", "E", "", "20100000001-09-T001-1.xml");
            sunat.AssertAccepted(sent, "R-20100000001-09-T001-1.xml");
            string ticket = TaxAuthority.Tag(sent, "Ticket");
            Assert.NotEqual("", ticket);

            File.Delete(Path.Combine(sunat.Dir, "out", "R-20100000001-09-T001-1.xml"));
            // Querying with C and that ticket must fetch the CDR again after the deletion.
            sunat.AssertAccepted(sunat.Run("S6", "C", ticket, "20100000001-09-T001-1.xml"), "R-20100000001-09-T001-1.xml");
        }

        [Fact]
        public void OtherCpeAndTheTciProviderAreAcceptedAndAWrongPasswordGivesTheFaultCode()
        {
            sunat.Make("20100000001-20-R001-1.xml", "Retention", "R001-1", "");
            // S7 is used for the retention document.
            sunat.AssertAccepted(sunat.Run("S7", "E", "", "20100000001-20-R001-1.xml"), "R-20100000001-20-R001-1.xml");
            sunat.Make("20100000001-01-F001-3.xml", "Invoice", "F001-3", Invoice);
            sunat.AssertAccepted(sunat.Run("S1", "E", "", "20100000001-01-F001-3.xml", ose: "TCI"), "R-20100000001-01-F001-3.xml");

            sunat.Make("20100000001-01-F001-4.xml", "Invoice", "F001-4", Invoice);
            string refused = sunat.Run("S1", "E", "", "20100000001-01-F001-4.xml", password: "wrong");
            Assert.Equal("True", TaxAuthority.Tag(refused, "HasError"));
            // The SUNAT provider reports the refusal as the code Client.0102.
            Assert.Equal("Client.0102", TaxAuthority.Tag(refused, "Code"));
            refused = sunat.Run("S1", "E", "", "20100000001-01-F001-4.xml", password: "wrong", ose: "TCI");
            // The TCI provider reports the same refusal as the bare code 0102, together with its
            // own message.
            Assert.Equal("0102", TaxAuthority.Tag(refused, "Code"));
            Assert.Equal("Usuario o contrasena incorrectos", TaxAuthority.Tag(refused, "Message"));
        }
    }
}
