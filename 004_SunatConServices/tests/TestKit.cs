/*
 * Each builder writes into the folder it is given and returns the path or bytes it made; nothing
 * here deletes them. Run starts the built dll as a child process with extra environment variables
 * and returns its exit code with stdout and stderr combined.
 */
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Ionic.Zip;

namespace SunatConServices.Tests
{
    /// <summary>Shared by the 004 tests: a certificate, a UBL document, a CDR zip and a run of the built program.</summary>
    public static class TestKit
    {
        public static string NewDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "sunat-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        public static string MakePfx(string dir, string password = "123456")
        {
            using RSA rsa = RSA.Create(2048);
            // The subject's SERIALNUMBER is the same eleven digits used as the issuer ID in the
            // test documents. The certificate is valid from one day ago for one year.
            var req = new CertificateRequest("CN=EMPRESA DEMO, SERIALNUMBER=20100000001", rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
            using X509Certificate2 cert = req.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1));
            string path = Path.Combine(dir, "cert.pfx");
            // Exported as PKCS#12 under the password, by default 123456, which the tests pass back
            // to the program.
            File.WriteAllBytes(path, cert.Export(X509ContentType.Pfx, password));
            return path;
        }

        public static string MakeUbl(string dir, string fileName, string root, string id, string body = "", int extensions = 1)
        {
            // One empty ExtensionContent per requested extension, for example extensions = 2 gives
            // two slots for the signer to choose between.
            string ext = string.Concat(Enumerable.Repeat("<ext:UBLExtension><ext:ExtensionContent/></ext:UBLExtension>", extensions));
            string path = Path.Combine(dir, fileName);
            // The default namespace is built from the root name, for example Invoice gives
            // ...:Invoice-2. The body is inserted unescaped after cbc:ID.
            File.WriteAllText(path, "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<" + root
                + " xmlns=\"urn:oasis:names:specification:ubl:schema:xsd:" + root + "-2\""
                + " xmlns:cac=\"urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2\""
                + " xmlns:cbc=\"urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2\""
                + " xmlns:ext=\"urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2\""
                + " xmlns:sac=\"urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1\">\n"
                + "  <ext:UBLExtensions>" + ext + "</ext:UBLExtensions>\n"
                + "  <cbc:UBLVersionID>2.1</cbc:UBLVersionID>\n  <cbc:ID>" + id + "</cbc:ID>\n" + body + "</" + root + ">\n");
            return path;
        }

        public static byte[] CdrZip(string entryName, string code, string description)
        {
            // A minimal ApplicationResponse whose ResponseCode and Description come from the
            // arguments.
            string xml = "<ar:ApplicationResponse xmlns:ar=\"urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2\""
                + " xmlns:cac=\"urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2\""
                + " xmlns:cbc=\"urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2\">"
                + "<cbc:ID>1700000000001</cbc:ID><cbc:ResponseDate>2024-01-15</cbc:ResponseDate><cbc:ResponseTime>10:00:00</cbc:ResponseTime>"
                + "<cac:DocumentResponse><cac:Response><cbc:ResponseCode>" + code + "</cbc:ResponseCode><cbc:Description>" + description
                + "</cbc:Description></cac:Response></cac:DocumentResponse></ar:ApplicationResponse>";
            using var ms = new MemoryStream();
            using (var zip = new ZipFile())
            {
                zip.AddEntry(entryName, System.Text.Encoding.UTF8.GetBytes(xml));
                // The ZipFile is disposed before ms.ToArray, after Save has written the archive to
                // the stream.
                zip.Save(ms);
            }
            return ms.ToArray();
        }

        public static int FreePort()
        {
            // Port 0 lets the system pick a free loopback port, which is read back and released.
            // Another process may take it before the caller uses it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>Runs `dotnet SunatConServices.dll args` as a user does, with env added to the environment.</summary>
        public static (int ExitCode, string Output) Run(IDictionary<string, string> env, params string[] args)
        {
            // Stdin is redirected and closed below, so a program that reads the console gets end
            // of input instead of waiting.
            var psi = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true, RedirectStandardError = true, RedirectStandardInput = true };
            psi.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, "SunatConServices.dll"));
            foreach (string a in args) psi.ArgumentList.Add(a);
            foreach (var kv in env) psi.Environment[kv.Key] = kv.Value;
            using Process p = Process.Start(psi);
            p.StandardInput.Close();
            // Stderr is read asynchronously while stdout is read to the end, so neither pipe can
            // fill up and stall the child.
            var err = p.StandardError.ReadToEndAsync();
            string output = p.StandardOutput.ReadToEnd();
            // After 120 seconds the whole process tree is killed, and the output so far goes into
            // the TimeoutException.
            if (!p.WaitForExit(120000)) { p.Kill(true); throw new TimeoutException(output); }
            // Stderr is appended after stdout in the returned text.
            return (p.ExitCode, output + err.Result);
        }
    }
}
