/*
 * Tests the signing and CDR-unzipping classes directly, and the built program in two failure
 * cases. The signing theory feeds clsFirmado a generated certificate and a UBL with two extension
 * slots. It checks where the signature lands, that it verifies, and that it stops verifying after
 * an edit. DesZip gets CDR zips from TestKit while its private output folder is set by reflection.
 * The Program tests set HTTPS_PROXY to a port with no listener, so every connection fails. They
 * then inspect the signed file, the zip and the written error response.
 */
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using Ionic.Zip;
using SunatConServices.classes;
using Xunit;

namespace SunatConServices.Tests
{
    public class SunatConServicesTests
    {
        const string Ext = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2";

        /// <summary>
        /// The document has two ExtensionContent slots: true must sign into index 0 and false into
        /// the last one, index 1.
        /// </summary>
        [Theory]
        [InlineData(true, 0)]
        [InlineData(false, 1)]
        public void FirmaXML_SignsIntoTheExtensionContentThatTheFlagNames(bool unSoloNodo, int expected)
        {
            string dir = TestKit.NewDir();
            string pfx = TestKit.MakePfx(dir);
            // The final argument 2 creates two UBLExtension elements, so the two flag values pick
            // different nodes.
            string xml = TestKit.MakeUbl(dir, "20100000001-01-F001-1.xml", "Invoice", "F001-1", "  <cbc:InvoiceTypeCode>01</cbc:InvoiceTypeCode>\n", 2);
            var sig = new clsFirmado
            {
                CertificadoDigital = Convert.ToBase64String(File.ReadAllBytes(pfx)),
                PasswordCertificado = "123456",
                XmlSinFirma = Convert.ToBase64String(File.ReadAllBytes(xml)),
                UnSoloNodoExtension = unSoloNodo
            };
            sig.FirmaXML();

            var doc = new XmlDocument { PreserveWhitespace = true };
            doc.Load(new MemoryStream(sig.XMLFirma));
            XmlNodeList contents = doc.GetElementsByTagName("ExtensionContent", Ext);
            XmlNodeList signatures = doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl);
            Assert.Single(signatures);
            // Assert.Same compares node identity, so the signature must be a child of that exact
            // ExtensionContent.
            Assert.Same(contents[expected], signatures[0].ParentNode);

            var signed = new SignedXml(doc);
            signed.LoadXml((XmlElement)signatures[0]);
            var cert = X509CertificateLoader.LoadPkcs12FromFile(pfx, "123456");
            // Passing true verifies only the signature, so the self-signed certificate's chain is
            // not checked.
            Assert.True(signed.CheckSignature(cert, true));
            // Changing the type code from 01 to 03 after signing must break verification, which
            // shows that the reference covers the whole document.
            doc.GetElementsByTagName("cbc:InvoiceTypeCode")[0].InnerText = "03";
            Assert.False(signed.CheckSignature(cert, true));
        }

        static clsSunat SunatWritingTo(string dir)
        {
            var sunat = new clsSunat("S1", "D", "20100000001MODDATOS", "moddatos", "SUNAT", false);
            // _PathCDR is private, so it is set by reflection. If the field is renamed, GetField
            // returns null and SetValue throws.
            typeof(clsSunat).GetField("_PathCDR", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(sunat, dir);
            return sunat;
        }

        [Fact]
        public void DesZip_ReportsTheCdrByItsResponseCodeAndKeepsEntriesInTheOutputFolder()
        {
            string dir = TestKit.NewDir();
            clsSunat sunat = SunatWritingTo(dir);

            string ok = sunat.DesZip(Convert.ToBase64String(TestKit.CdrZip("R-20100000001-01-F001-1.xml", "0", "La Factura ha sido aceptada")), "S1", "", "SUNAT", dir, "x.xml", "");
            Assert.Contains("<HasError>False</HasError>", ok);
            // The expected text has a space before each closing tag, matching how the response is
            // written.
            Assert.Contains("<Description>La Factura ha sido aceptada </Description>", ok);
            Assert.Contains("<CDRFile>R-20100000001-01-F001-1.xml </CDRFile>", ok);
            Assert.True(File.Exists(Path.Combine(dir, "R-20100000001-01-F001-1.xml")));

            // A ResponseCode other than 0, here 2800, must be reported as an error, with the
            // description as its message.
            string rejected = sunat.DesZip(Convert.ToBase64String(TestKit.CdrZip("R-20100000001-01-F001-2.xml", "2800", "El dato ingresado no es valido")), "S1", "", "SUNAT", dir, "x.xml", "");
            Assert.Contains("<HasError>True</HasError>", rejected);
            Assert.Contains("<Exception>", rejected);
            Assert.Contains("<Message>El dato ingresado no es valido </Message>", rejected);

            string inner = Path.Combine(dir, "in");
            Directory.CreateDirectory(inner);
            // An entry named ../R-escape.xml must raise InvalidDataException, and no file may
            // appear in the parent folder.
            Assert.Throws<InvalidDataException>(() => SunatWritingTo(inner).DesZip(Convert.ToBase64String(TestKit.CdrZip("../R-escape.xml", "0", "x")), "S1", "", "SUNAT", inner, "x.xml", ""));
            Assert.False(File.Exists(Path.Combine(dir, "R-escape.xml")));
        }

        [Fact]
        public void Program_SignsAndZipsTheInvoiceAndWritesTheErrorWhenTheConnectionIsRefused()
        {
            string dir = TestKit.NewDir();
            string output = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName;
            string pfx = TestKit.MakePfx(dir);
            string xml = TestKit.MakeUbl(dir, "20100000001-01-F001-1.xml", "Invoice", "F001-1");
            // FreePort returns a port with nothing listening on it, so the program's connection is
            // refused.
            var env = new Dictionary<string, string> { ["HTTPS_PROXY"] = "http://127.0.0.1:" + TestKit.FreePort() };

            // With only two arguments, fewer than 13, the program prints its usage line.
            Assert.Contains("cModel cAmbiente cUserName", TestKit.Run(env, "S1", "D").Output);

            var run = TestKit.Run(env, "S1", "D", "20100000001MODDATOS", "moddatos", "SUNAT", "false", xml, output, pfx, "123456", "E", "", "false");
            Assert.Equal(0, run.ExitCode);
            // The program writes the signed XML back over the input path.
            string signedXml = File.ReadAllText(xml);
            Assert.Contains("<SignatureValue>", signedXml);
            using (ZipFile zip = ZipFile.Read(Path.Combine(dir, "20100000001-01-F001-1.zip")))
            {
                ZipEntry entry = Assert.Single(zip.Entries);
                Assert.Equal("20100000001-01-F001-1.xml", entry.FileName);
                var ms = new MemoryStream();
                entry.Extract(ms);
                // The zip sits beside the input with one entry that is byte-for-byte the signed
                // file.
                Assert.Equal(File.ReadAllBytes(xml), ms.ToArray());
            }
            string answer = File.ReadAllText(Path.Combine(output, "20100000001-01-F001-1.xml.out"));
            Assert.Contains("<HasError>True</HasError>", answer);
            Assert.Contains("Connection refused", answer);
            // A refused connection is reported with the code 0004.
            Assert.Contains("<CodProtheus>0004</CodProtheus>", answer);
        }

        [Fact]
        public void Program_WritesTheErrorWhenTheChannelFaultsOnOpen()
        {
            string dir = TestKit.NewDir();
            string output = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName;
            string xml = TestKit.MakeUbl(dir, "20100000001-01-F001-1.xml", "Invoice", "F001-1");
            var env = new Dictionary<string, string> { ["HTTPS_PROXY"] = "http://127.0.0.1:" + TestKit.FreePort() };

            // No user name: the client's Open fails and leaves it faulted.
            var run = TestKit.Run(env, "S1", "D", "", "moddatos", "SUNAT", "false", xml, output, TestKit.MakePfx(dir), "123456", "E", "", "false");
            Assert.Equal(0, run.ExitCode);
            string answer = File.ReadAllText(Path.Combine(output, "20100000001-01-F001-1.xml.out"));
            Assert.Contains("<HasError>True</HasError>", answer);
            // Even after the failure, the response file must be complete up to its closing
            // </Response>.
            Assert.EndsWith("</Response>", answer.Trim());
        }
    }
}
