using System;
using System.IO;
using System.Xml;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;

namespace SunatConServices.classes
{
    /// <summary>
    /// Signs a UBL document with an enveloped XML-DSig signature (RSA-SHA1 over the whole
    /// document) and places it in an ExtensionContent of ext:UBLExtensions. With
    /// UnSoloNodoExtension the document carries a single UBLExtension and the signature goes into
    /// it; otherwise it goes into the last one, the others keeping their own content.
    /// </summary>
    internal class clsFirmado
    {
        public string CertificadoDigital = "";
        public string PasswordCertificado = "";
        public string XmlSinFirma = "";
        public bool UnSoloNodoExtension;
        public byte[] XMLFirma;

        public void FirmaXML()
        {
            X509Certificate2 cert = X509CertificateLoader.LoadPkcs12(Convert.FromBase64String(CertificadoDigital), PasswordCertificado);

            XmlDocument doc = new XmlDocument();
            doc.PreserveWhitespace = true;
            doc.Load(new MemoryStream(Convert.FromBase64String(XmlSinFirma)));
            XmlNamespaceManager nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("ext", "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2");
            XmlNodeList nodos = doc.SelectNodes("/*/ext:UBLExtensions/ext:UBLExtension/ext:ExtensionContent", nsMgr);
            XmlNode nodo = nodos[UnSoloNodoExtension ? 0 : nodos.Count - 1];

            SignedXml signedXml = new SignedXml(doc);
            signedXml.SigningKey = cert.GetRSAPrivateKey();
            signedXml.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url;
            Reference reference = new Reference("");
            reference.DigestMethod = SignedXml.XmlDsigSHA1Url;
            reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
            signedXml.AddReference(reference);
            KeyInfo keyInfo = new KeyInfo();
            keyInfo.AddClause(new KeyInfoX509Data(cert));
            signedXml.KeyInfo = keyInfo;
            signedXml.ComputeSignature();
            nodo.AppendChild(doc.ImportNode(signedXml.GetXml(), true));

            using (MemoryStream ms = new MemoryStream())
            {
                doc.Save(ms);
                XMLFirma = ms.ToArray();
            }
        }
    }
}
