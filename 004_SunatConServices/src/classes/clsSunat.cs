/*
 * Sends electronic tax documents to SUNAT, or to the endpoint selected for the TCI transmitter
 * value, and writes the outcome as an XML response file. The constructor picks an endpoint from
 * model, environment and transmitter, and builds two WCF clients that share the same binding
 * settings and credentials. sendDocument either signs, zips and submits the XML, or, in query
 * mode, looks up an earlier ticket or document id. Model S6 uses OAuth-authenticated REST calls
 * instead of SOAP for these steps. Any CDR zip received is passed to DesZip, which saves each XML
 * entry under the output folder recorded by sendDocument and returns a response fragment that
 * sendDocument completes.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.ServiceModel;
using Ionic.Zip;
using System.Security.Cryptography.X509Certificates;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Threading;
using System.ServiceModel.Channels;
using System.Security.Cryptography.Xml;
using Newtonsoft.Json;
using RestSharp;
using System.Security.Authentication;
using SunatConServices.SunatConectionServices;

namespace SunatConServices.classes
{
    /// <summary>
    /// Holds two clients built in the constructor: one billService client for sending and status
    /// queries on the chosen endpoint, and one fixed to the production consultation endpoint. An
    /// instance is therefore tied to one model, environment and credential set.
    /// </summary>
    class clsSunat
    {
        /// <summary>
        /// WCF client for the endpoint chosen by getEndPoint. sendDocument opens it inside its try
        /// block and closes it, or aborts it when it is faulted.
        /// </summary>
        private SunatConServices.SunatConectionServices.billServiceClient service;
        /// <summary>
        /// Client used only for getStatusCdr. Its address is fixed in the constructor and does not
        /// depend on cAmbiente or the transmitter.
        /// </summary>
        private SunatConServices.SunatConsultaProd.billServiceClient ConsultaServiceP;

        // cModel = Tipo de modelo de Documento
        // cAmbiente = Ambiente dond se enviara el documento
        // Como ya es un estandar el Binding donde compila para SunaT
        private Binding CreateBinding()
        {
            // Starts from the elements of a basic HTTP binding with transport security plus
            // message credentials, so the user name and password set in the constructor travel in
            // the SOAP security header over HTTPS.
            var bindingElements = new BasicHttpBinding(BasicHttpSecurityMode.TransportWithMessageCredential).CreateBindingElements();
            // Turns off the timestamp in the security header. The element is found by type, so
            // this relies on TransportWithMessageCredential having produced a
            // SecurityBindingElement.
            bindingElements.Find<SecurityBindingElement>().IncludeTimestamp = false;
            // The edited elements are wrapped in a CustomBinding because BasicHttpBinding does not
            // expose the timestamp setting.
            return new CustomBinding(bindingElements);
        }

        private String _rootFolder = Environment.CurrentDirectory;
        /// <summary>
        /// Output folder for CDR files. sendDocument sets it and GetCDRPath reads it, so DesZip
        /// called on its own falls back to the current directory while this is empty.
        /// </summary>
        private String _PathCDR = "";
        /// <summary>
        /// Copied to clsZipFiles.isDevelop. While it is true, each generated zip is also written to
        /// disk next to the source XML.
        /// </summary>
        public bool _lDev = true;

        // una vez que tiene el binding se define el endpoint que estara de acuerdo al ambiente que 
        // desee enviar los documentos
        public clsSunat(
                        string cModel, string cAmbiente, string cUserName, string cPassword,
                        string Transmisor, bool lRevDev)
        {
            // Endpoint for the main client only; see getEndPoint for how model, environment and
            // transmitter select it.
            string _endPoint = getEndPoint(cModel, cAmbiente, Transmisor, lRevDev);

            // ServicePointManager settings are static and apply to the whole process, not just to
            // this instance. CheckCertificateRevocationList makes the HTTPS handshake also check
            // the server certificate against revocation lists.
            ServicePointManager.UseNagleAlgorithm = true;
            ServicePointManager.Expect100Continue = false;
            ServicePointManager.CheckCertificateRevocationList = true;

            // Each client gets its own binding object from CreateBinding, built from identical
            // settings.
            service = new billServiceClient(CreateBinding(), new EndpointAddress(_endPoint));
            service.ClientCredentials.UserName.UserName = cUserName;
            service.ClientCredentials.UserName.Password = cPassword;
            // The callback accepts a server certificate only when default validation reported no
            // SSL policy errors. Because it is process-wide, the assignment after the second
            // client replaces this one with an identical delegate.
            ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(ValidateServerCertificate);

            //endPoint del servicio Produccion Consulta CDR
            string _endPointP = "https://e-factura.sunat.gob.pe/ol-it-wsconscpegem/billConsultService?wsdl";
            ServicePointManager.UseNagleAlgorithm = true;
            ServicePointManager.Expect100Continue = false;
            ServicePointManager.CheckCertificateRevocationList = true;

            // The consultation client reuses the same user name and password as the sending
            // client.
            ConsultaServiceP = new SunatConsultaProd.billServiceClient(CreateBinding(), new EndpointAddress(_endPointP));
            ConsultaServiceP.ClientCredentials.UserName.UserName = cUserName;
            ConsultaServiceP.ClientCredentials.UserName.Password = cPassword;
            ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }

        /// <summary>
        /// Returns true only for SslPolicyErrors.None, so a name mismatch, an untrusted chain or a
        /// missing certificate rejects the connection.
        /// </summary>
        public static bool ValidateServerCertificate(Object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
        {
            return sslPolicyErrors == SslPolicyErrors.None;
        }
        //------------------


        private string getEndPoint(string cTipoModelo, string cAmbiente, string OSE, bool lRevDev)
        {
            string _endPoint = "";
            // Transmitter "TCI" chooses its own test or production host whatever cTipoModelo is.
            // Any other value goes to the SUNAT hosts, chosen by model.
            if (OSE == "TCI")
            {
                _endPoint = "https://ose.pe/ol-ti-itcpe/billService3.svc?wsdl";
                // Only "D" selects the test host; every other value of cAmbiente, including an
                // empty one, yields production.
                if (cAmbiente == "D")
                {
                    _endPoint = "https://ose-test.com/ol-ti-itcpe/billService3.svc?wsdl";
                }
                else
                {
                    _endPoint = "https://ose.pe/ol-ti-itcpe/billService3.svc?wsdl";
                }
            }
            else
            {
                _endPoint = "https://e-beta.sunat.gob.pe/ol-ti-itcpfegem-beta/billService";
                // Example: cTipoModelo "SE", lRevDev false and cAmbiente "P" skip the S6 case and
                // the otroscpe branch, ending at the production invoice billService. With lRevDev
                // true, the same input would go to the otroscpe endpoint instead.
                switch (cTipoModelo)
                {
                    // Model S6 maps to the guide-emission billService, but sendDocument sends S6
                    // through the REST API rather than through this client.
                    case "S6":
                        if (cAmbiente == "D")
                        {
                            _endPoint = "https://e-beta.sunat.gob.pe/ol-ti-itemision-guia-gem-beta/billService";
                        }
                        else
                        {
                            _endPoint = "https://e-guiaremision.sunat.gob.pe/ol-ti-itemision-guia-gem/billService";
                        }
                        break;
                    default:
                        // SE goes to the otroscpe endpoint only when lRevDev is true; S7 always
                        // goes there.
                        if ((cTipoModelo == "SE" && lRevDev) || cTipoModelo == "S7")
                        {
                            if (cAmbiente == "D")
                            {
                                _endPoint = "https://e-beta.sunat.gob.pe/ol-ti-itemision-otroscpe-gem-beta/billService";
                            }
                            else
                            {
                                _endPoint = "https://www.sunat.gob.pe/ol-ti-itemision-otroscpe-gem/billService";
                            }
                        }
                        else
                        {
                            if (cAmbiente == "D")
                            {
                                _endPoint = "https://e-beta.sunat.gob.pe/ol-ti-itcpfegem-beta/billService";
                            }
                            else
                            {
                                _endPoint = "https://e-factura.sunat.gob.pe/ol-ti-itcpfegem/billService";
                            }
                        }
                        break;
                }
            }
            
            return _endPoint;
        }


        /// <summary>
        /// Sends or queries one document and records the result in a .xml.out file under
        /// outputResponse. opcWS "E" (also used when opcWS is empty) signs PathFileXML, zips it and
        /// submits it. Any other opcWS value treats IdCBaja as an existing ticket or, for bill
        /// models, as a dash-separated document id. For S6, aCredGRE needs four entries and
        /// cAmbiente must not be null, because it is compared with Equals.
        /// </summary>
        public void sendDocument(string PathFileXML, string outputResponse, string PathCertificate, string PassCertificate, string cModel,
                                 string opcWS, string IdCBaja, bool Consola, string OSE, string[] aCredGRE, string cAmbiente)
        {
            string cEnlace = "";
            // The zip path is beside the source XML with the same base name; for example,
            // /in/F001-1.xml gives /in/F001-1.zip. The file is saved there only when _lDev is
            // true.
            string NombreZip = Path.GetDirectoryName(PathFileXML) + "/" + Path.GetFileNameWithoutExtension(PathFileXML) + ".zip";
            // Example: outputResponse "out" and "F001-1.xml" give "out/F001-1.xml.out".
            string SalidaResponse = outputResponse + "/" + Path.GetFileNameWithoutExtension(PathFileXML) + ".xml.out";
            string ConstanciaRecepcion = "";
            string pRecibe = "";
            string cResult;
            string cTicketStatus = "";
            string cNomArchivo = Path.GetFileNameWithoutExtension(PathFileXML);
            string cTicket="";
            string cArchivo = "";
            string cTokenSunat = "";
            string cServiceAuthTest = "https://gre-test.nubefact.com/v1/clientessol/";
            string cServiceAuth = "https://api-seguridad.sunat.gob.pe/v1/clientessol/";
            string cGREURLTest = "https://gre-test.nubefact.com/v1/contribuyente/gem/comprobantes/";
            string cGREURL = "https://api-cpe.sunat.gob.pe/v1/contribuyente/gem/comprobantes/";
            string cStatusCode = "";
            string cIndCDRGenerado = "";
            string cResponseCode = "";
            string cResponseDesc = "";
            string cResultMessage;
            // The inner catch blocks set this, so the result section after them is skipped once an
            // error has already been written.
            bool lProcessSend=false;
            // Set when an SE summary is still pending. It suppresses the CDR step and the second
            // closing of the response.
            bool lBajaEnEspera = false;
            // Stored on the instance so that GetCDRPath, called from DesZip, writes CDR files into
            // the same folder as the response file.
            _PathCDR = outputResponse;

            // Only the empty string is mapped to sending; a null opcWS is left unchanged.
            if(string.Empty==opcWS)
            {
                opcWS = "E";
            }

            // Crear ZIP donde se ubica la SUNAT
            // Pongo para definir en reenvio
            clsZipFiles f = new clsZipFiles();

            if (opcWS == "E")
            {
                // Firma el documento
                clsFirmado sig = new clsFirmado();
                // clsFirmado receives both the certificate and the unsigned XML as base64 strings
                // read from disk.
                sig.CertificadoDigital = Convert.ToBase64String(File.ReadAllBytes(PathCertificate));
                sig.PasswordCertificado = PassCertificate;
                sig.XmlSinFirma = Convert.ToBase64String(File.ReadAllBytes(PathFileXML));
                sig.UnSoloNodoExtension = false;
                sig.FirmaXML();

                // Generar el Zip a partir de la firma
                f.File2Compress = sig.XMLFirma;
                f.NameFileZip = NombreZip;
                f.isDevelop = _lDev;
                f.NamedFile = Path.GetFileName(PathFileXML);
                // The zip is built from the signed bytes in memory, so the submitted archive holds
                // the signed XML under the original file name.
                f.GenZip();
                
                // Graba la firma del certificado
                File.WriteAllBytes(PathFileXML, sig.XMLFirma);
            }

            // The branches inside the try below write into this writer, and each ending closes it
            // after writing the closing Response tag.
            StreamWriter sw = new StreamWriter(SalidaResponse);
            // S6 guides need an OAuth bearer token for both the upload and the status query, so
            // the token is requested in both opcWS modes.
            if (cModel == "S6")
            {
                Console.WriteLine("001 - Iniciando generación de Token.");
                if (cAmbiente.Equals("D"))
                {
                    cServiceAuth = cServiceAuthTest;
                }

                // aCredGRE[0] appears both in the token URL path and as client_id.
                var clientToken = new RestClient(cServiceAuth + aCredGRE[0] + "/oauth2/token");
                clientToken.Timeout = -1;
                var request = new RestRequest(Method.POST);
                // Password grant: the client credentials in aCredGRE[0] and [1] are combined with
                // the user credentials in [2] and [3].
                request.AddParameter("grant_type", "password");
                request.AddParameter("scope", "https://api-cpe.sunat.gob.pe");
                request.AddParameter("client_id", aCredGRE[0]);
                request.AddParameter("client_secret", aCredGRE[1]);
                request.AddParameter("username", aCredGRE[2]);
                request.AddParameter("password", aCredGRE[3]);

                // Forces TLS 1.2 before the token call. The setting is process-wide, so it also
                // applies to later connections made by this process.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

                IRestResponse responseToken = clientToken.Execute(request);
                
                // Only access_token is read. It is reused as the Bearer header for both the upload
                // and the envios query.
                cTokenSunat = JsonConvert.DeserializeObject<TokenSUNAT>(responseToken.Content).access_token;

                Console.WriteLine("002 - Finalizando generación de Token.");
            }

            

            try
            {
                sw.WriteLine("<Response>");
                sw.WriteLine("    <SendingDate>" + DateTime.Now.ToString() + "</SendingDate>");
                Console.WriteLine("SENDING DATE :" + DateTime.Now.ToString());
                sw.WriteLine("    <FileName>" + NombreZip + "</FileName>");
                Console.WriteLine("SENDING FILE: " + NombreZip);

                // The sending client is opened once here and closed by whichever branch finishes
                // the work.
                service.Open();
                // Model SE uses the ticket flow: sendSummary returns a ticket, and the result is
                // then fetched with getStatus.
                if (cModel == "SE")
                {
                    if (opcWS == "E")
                    {
                        cNomArchivo = cNomArchivo.ToUpper();
                        Console.WriteLine("Nombre archivo summary:" + Path.GetFileNameWithoutExtension(PathFileXML));
                        // The name sent is the upper-cased base name plus ".zip", which may differ
                        // in case from the zip file saved on disk.
                        ConstanciaRecepcion = service.sendSummary(cNomArchivo + ".zip", f.ZipFileGen, "");
                        pRecibe = ConstanciaRecepcion;
                         // Waits five seconds after submitting before the first status request;
                         // query mode "C" waits the same amount before its getStatus call.
                         Thread.Sleep(5000);
                    }
                    else
                    {
                        // In query mode, IdCBaja is the ticket returned by an earlier summary
                        // send.
                        ConstanciaRecepcion = IdCBaja;
                    }

                    // An empty ticket skips the status request. The code then reaches the result
                    // section with no status and no CDR, and only the closing tag is written.
                    if (string.Empty != ConstanciaRecepcion)
                    {
                        try
                        {
                            if (opcWS == "C")
                            {
                                Thread.Sleep(5000);
                            }

                            statusResponse result = service.getStatus(ConstanciaRecepcion);

                            // When the status carries a CDR zip, pRecibe is replaced with its
                            // base64 form for DesZip; otherwise pRecibe keeps its earlier value.
                            if (null != result.content)
                            {
                                pRecibe = Convert.ToBase64String(result.content);
                            }
                            // The ticket's status code is compared with "98" and "098" below and
                            // passed to DesZip as Status.
                            cTicketStatus = result.statusCode;
                        }
                        catch (FaultException e)
                        {
                            string cCode = "";
                            string cMessage = "";
                            if (OSE == "TCI")
                            {
                                // For TCI, the fault message becomes the code, and the description
                                // is read from a JSON object carried as text in the fault detail
                                // element.
                                cCode = e.Message;
                                cMessage = JsonConvert.DeserializeObject<TCIRespuesta>(e.CreateMessageFault().GetDetail<XmlElement>().InnerText).descripcion;
                            }
                            else
                            {
                                cCode = e.Code.Name;
                                cMessage = e.Message;
                            }

                            sw.WriteLine("    <HasError>True</HasError>");
                            sw.WriteLine("    <Exception>");
                            sw.WriteLine("        <Code>" + cCode + "</Code>");
                            sw.WriteLine("        <Message>" + cMessage + "</Message>");
                            // Each inner or middle catch writes its own fixed code (0001 to 0004)
                            // in this last tag, so the caller can tell which step failed.
                            sw.WriteLine("        <CodProtheus>0001</CodProtheus>");
                            sw.WriteLine("    </Exception>");
                            sw.WriteLine("</Response>");
                            sw.Close();
                            Console.WriteLine(cEnlace);
                            if (Consola)
                            {
                                Console.ReadKey();
                            }
                            service.Close();
                            // Marks the error as already reported, so the result section below
                            // does not write a second body.
                            lProcessSend = true;
                        }
                        catch (Exception e)
                        {
                            string cMessage="";

                            cMessage=e.Message;

                            sw.WriteLine("    <HasError>True</HasError>");
                            sw.WriteLine("    <Exception>");
                            sw.WriteLine("        <Code>500</Code>");
                            sw.WriteLine("        <Message>" + cMessage + "</Message>");
                            sw.WriteLine("        <CodProtheus>0002</CodProtheus>");
                            sw.WriteLine("    </Exception>");
                            sw.WriteLine("</Response>");
                            sw.Close();
                            Console.WriteLine(cEnlace);
                            if (Consola)
                            {
                                Console.ReadKey();
                            }
                            // After a general exception the channel may be faulted, and Close on a
                            // faulted WCF channel throws, so Abort is used in that state.
                            if (service.State == CommunicationState.Faulted) { service.Abort(); } else { service.Close(); }
                            lProcessSend = true;
                        }
                        
                    }
                }
                else
                { //UBL20  Invoice o Nota de Credito o Debito
                    // Non-SE models: S6 guides go to the REST API, and other models go to
                    // sendBill, which returns the CDR zip in the same call.
                    try
                    {
                        if (opcWS == "E")
                        {
                            if (cModel == "S6")
                            {
                                Console.WriteLine("003 - Iniciando transmisión de Guía de Remisión Electrónica.");
                                if (cAmbiente.Equals("D"))
                                {
                                    cGREURL = cGREURLTest;
                                }

                                cNomArchivo = cNomArchivo.ToUpper();
                                // The REST body carries the zip as base64 together with its
                                // SHA-256 hash.
                                cArchivo = Convert.ToBase64String(f.ZipFileGen);
                                SHA256Managed crypt = new SHA256Managed();
                                var hashBytes = crypt.ComputeHash(f.ZipFileGen);
                                // BitConverter gives dash-separated upper-case hex; for example,
                                // bytes 0xAB 0x01 become "AB-01", and removing the dashes and
                                // lower-casing yields "ab01".
                                string cHashZip = BitConverter.ToString(hashBytes).Replace("-", string.Empty).ToLower();

                                // The upper-cased base name is appended to the comprobantes URL,
                                // and the same name plus ".zip" goes in nomArchivo.
                                var clientSend = new RestClient(cGREURL + cNomArchivo);
                                clientSend.Timeout = -1;
                                var requestSend = new RestRequest(Method.POST);
                                requestSend.AddHeader("Content-Type", "application/json");
                                requestSend.AddHeader("Authorization", "Bearer " + cTokenSunat);

                                var body = new RequestEnviar
                                {
                                    archivo = new Archivo 
                                    { 
                                        nomArchivo = cNomArchivo + ".zip",
                                        arcGreZip = cArchivo,
                                        hashZip = cHashZip
                                    }
                                };

                                String enviarpeticion = JsonConvert.SerializeObject(body);
                                requestSend.AddParameter("application/json", enviarpeticion, ParameterType.RequestBody);

                                IRestResponse respuesta = clientSend.Execute(requestSend);
                                // Only the ticket is kept here; the guide result is fetched later
                                // from envios plus the ticket in the result section.
                                cTicket = JsonConvert.DeserializeObject<TicketSUNAT>(respuesta.Content).numTicket;
                                Console.WriteLine("Ticket: " + cTicket);
                                Console.WriteLine("004 - Finalizando transmisión de Guía de Remisión Electrónica.");
                            }
                            else
                            {
                                cNomArchivo = cNomArchivo.ToUpper();
                                Console.WriteLine("Nombre archivo bill:" + Path.GetFileNameWithoutExtension(PathFileXML));
                                // sendBill returns the CDR zip bytes directly, so no status query
                                // follows for these models.
                                pRecibe = Convert.ToBase64String(service.sendBill(cNomArchivo + ".zip", f.ZipFileGen, ""));
                            }
                        }
                        else
                        {
                            if (cModel == "S6")
                            {
                                // For guides, IdCBaja is an earlier ticket, which is queried in
                                // the result section.
                                cTicket = IdCBaja;
                            }
                            else
                            {
                                // IdCBaja must have four dash-separated parts; for example,
                                // "A-B-C-12" calls getStatusCdr("A","B","C",12) on the fixed
                                // production consultation client, whatever cAmbiente is. Fewer
                                // parts, or a non-numeric fourth part, throws and ends in the 0004
                                // branch.
                                string[] cNumId = IdCBaja.Split('-');
                                pRecibe = Convert.ToBase64String(ConsultaServiceP.getStatusCdr(cNumId[0], cNumId[1], cNumId[2], int.Parse(cNumId[3])).content);
                            }
                        }

                    }
                    catch (FaultException e)
                    {
                        string cCode = "";
                        string cMessage = "";
                        if (OSE == "TCI")
                        {
                            cCode = e.Message;
                            cMessage = JsonConvert.DeserializeObject<TCIRespuesta>(e.CreateMessageFault().GetDetail<XmlElement>().InnerText).descripcion;
                        }
                        else
                        {
                            cCode = e.Code.Name;
                            cMessage = e.Message;
                        }

                        sw.WriteLine("    <HasError>True</HasError>");
                        sw.WriteLine("    <Exception>");
                        sw.WriteLine("        <Code>" + cCode + "</Code>");
                        sw.WriteLine("        <Message>" + cMessage + "</Message>");
                        sw.WriteLine("        <CodProtheus>0003</CodProtheus>");
                        sw.WriteLine("    </Exception>");
                        sw.WriteLine("</Response>");
                        sw.Close();
                        Console.WriteLine(cEnlace);
                        if (Consola)
                        {
                            Console.ReadKey();
                        }
                        service.Close();
                        lProcessSend = true;
                    }
                    catch (Exception e)
                    {
                        string cCode = "";
                        string cMessage = "";

                        cCode = e.Message;

                        sw.WriteLine("    <HasError>True</HasError>");
                        sw.WriteLine("    <Exception>");
                        sw.WriteLine("        <Code>" + cCode + "</Code>");
                        sw.WriteLine("        <Message>" + cMessage + "</Message>");
                        sw.WriteLine("        <CodProtheus>0004</CodProtheus>");
                        sw.WriteLine("    </Exception>");
                        sw.WriteLine("</Response>");
                        sw.Close();
                        Console.WriteLine(cEnlace);
                        if (Consola)
                        {
                            Console.ReadKey();
                        }
                        if (service.State == CommunicationState.Faulted) { service.Abort(); } else { service.Close(); }
                        lProcessSend = true;
                    }
                }

                // Reached only when no inner catch has reported an error.
                if (!lProcessSend)
                {
                    // SE status "98" or "098" is treated as pending: a non-error message carrying
                    // the ticket is written instead of processing a CDR.
                    if (cTicketStatus == "098" || cTicketStatus == "98")
                    {
                        if (cModel == "SE")
                        {
                            sw.WriteLine("    <HasError>False</HasError>");
                            sw.WriteLine("     <Message>");
                            sw.WriteLine("        <Code>0</Code>");
                            sw.WriteLine("        <Description>Comunicado de baja en espera de respuesta</Description>");
                            sw.WriteLine("         <Date>" + DateTime.Now.ToString("yyyy - MM - dd") + " </Date>");
                            sw.WriteLine("         <Time>" + DateTime.Now.ToString("HH:mm:ss") + " </Time>");
                            sw.WriteLine("        <IDCBaja>" + ConstanciaRecepcion + "</IDCBaja>");
                            sw.WriteLine("        <Status>" + cTicketStatus + " </Status>");
                            sw.WriteLine("     </Message>");
                            sw.WriteLine("</Response>");
                            sw.Close();
                            // This branch has already closed the writer, so the flag skips the CDR
                            // step and the second closing tag.
                            lBajaEnEspera = true;
                        }
                    }

                    if (!lBajaEnEspera)
                    {
                        if (cModel == "S6")
                        {
                            Console.WriteLine("005 - Iniciando Consulta de Guía de Remisión Electrónica.");
                            if (cAmbiente.Equals("D"))
                            {
                                cGREURL = cGREURLTest;
                            }

                            // In send mode the ticket comes from the upload; in query mode it
                            // comes from IdCBaja.
                            var client = new RestClient(cGREURL + "envios/" + cTicket);
                            client.Timeout = -1;
                            var requestSendCons = new RestRequest(Method.GET);
                            requestSendCons.AddHeader("Authorization", "Bearer " + cTokenSunat);
                            IRestResponse responseCons = client.Execute(requestSendCons);

                            var respuesta = JsonConvert.DeserializeObject<RespConsSUNAT>(responseCons.Content);

                            cStatusCode = respuesta.codRespuesta;
                            cIndCDRGenerado = respuesta.indCdrGenerado;

                            // Error details are read only when indCdrGenerado is "0".
                            if (cIndCDRGenerado == "0")
                            {
                                cResponseCode = respuesta.error.numError;
                                cResponseDesc = respuesta.error.desError;
                            }
                            
                            // arcCdr is taken as the base64 CDR zip that DesZip decodes.
                            pRecibe = respuesta.arcCdr;

                            Console.WriteLine("Respuesta SUNAT:" + cStatusCode);
                            Console.WriteLine("006 - Finalizando Consulta de Guía de Remisión Electrónica.");
                            // Only status 98, or 99 without a CDR, writes output in this block.
                            // Other combinations rely on the CDR step below; for example, 99 with
                            // indCdrGenerado "1" goes straight to DesZip.
                            if (cStatusCode == "98" || (cStatusCode == "99" && cIndCDRGenerado == "0"))
                            {
                                if (cStatusCode == "99" && cIndCDRGenerado == "0") 
                                {
                                    sw.WriteLine("    <HasError>True</HasError>");
                                    byte[] array = System.Text.Encoding.Default.GetBytes(cResponseDesc);
                                    cResultMessage = System.Text.Encoding.UTF8.GetString(array);
                                    if (!string.IsNullOrEmpty(cTicket)) {sw.WriteLine("    <Ticket>" + cTicket + "</Ticket>");};
                                    sw.WriteLine("    <Exception>");
                                    sw.WriteLine("        <Code>" + cResponseCode + "</Code>");
                                    sw.WriteLine("        <Message>" + cResultMessage + "</Message>");
                                    sw.WriteLine("    </Exception>");
                                }
                                else
                                {
                                    sw.WriteLine("    <HasError>False</HasError>");
                                    cResultMessage = "En espera de procesamiento de la GRE por parte de la SUNAT, espere un momento y posteriormente consulte a través de la acción Monitor.";
                                    if (!string.IsNullOrEmpty(cTicket)) { sw.WriteLine("    <Ticket>" + cTicket + "</Ticket>"); };
                                    sw.WriteLine("    <Message>");
                                    sw.WriteLine("        <Code>" + cStatusCode + "</Code>");                                
                                    sw.WriteLine("        <Description>" + cResultMessage + "</Description>");
                                    sw.WriteLine("    </Message>");
                                }
                            }
                        }
                        // Aqui proceso los documentos para dejarlos en el Portal
                        if (!string.IsNullOrEmpty(pRecibe) || (cModel=="S6" && cIndCDRGenerado=="1"))
                        {
                            // DesZip returns only the inner fragment of the response; this method
                            // adds the closing Response tag after it.
                            cResult= DesZip(pRecibe, cModel, cTicketStatus, OSE, outputResponse, PathFileXML, cTicket);
                            // An empty result means the zip held no .xml entry, or every such
                            // entry failed to parse.
                            if (string.Empty == cResult)
                            {
                                sw.WriteLine("    <HasError>True</HasError>");
                                sw.WriteLine("    <Exception>");
                                sw.WriteLine("        <Code>001</Code>");
                                sw.WriteLine("        <Message>No se pudo Leer respuesta CRD</Message>");
                                sw.WriteLine("    </Exception>");
                            }
                            else {sw.WriteLine(cResult);}
                        }
                        
                        sw.WriteLine("</Response>");
                        sw.Close();

                        Console.WriteLine("CLOSE SERVICE  :/");
                    }

                    // Closes the sending client after both the pending and the completed outcomes.
                    service.Close();
                }
                
            }
            catch (FaultException e)
            {
                Console.WriteLine("CLOSE SERVICE  :/");
                service.Close();

                Console.WriteLine("EXCEPTION :");
                Console.WriteLine(e.Code.Name + "-" + e.Message);
                cEnlace += e.Code.Name;

                string cCode = "";
                string cMessage = "";
                if (OSE == "TCI")
                {
                    cCode = e.Message;
                    cMessage = JsonConvert.DeserializeObject<TCIRespuesta>(e.CreateMessageFault().GetDetail<XmlElement>().InnerText).descripcion;
                }
                else
                {
                    cCode = e.Code.Name;
                    cMessage = e.Message;
                }

                sw.WriteLine("    <HasError>True</HasError>");
                sw.WriteLine("    <Exception>");
                sw.WriteLine("        <Code>" + cCode + "</Code>");
                sw.WriteLine("        <Message>" + cMessage + "</Message>");
                sw.WriteLine("        <Ruta>" + PathFileXML + "</Ruta>");
                if (cModel == "SE")
                {
                    sw.WriteLine("        <IDCBaja>" + ConstanciaRecepcion + "</IDCBaja>");
                }
                sw.WriteLine("    </Exception>");
                sw.WriteLine("</Response>");
                sw.Close();
            }
            catch (Exception e)
            {
                Console.WriteLine("CLOSE SERVICE  :/");
                if (service.State == CommunicationState.Faulted) { service.Abort(); } else { service.Close(); }

                Console.WriteLine("EXCEPTION :");
                string cMessage = e.Message;


                sw.WriteLine("    <HasError>True</HasError>");
                sw.WriteLine("    <Exception>");
                sw.WriteLine("        <Code>500</Code>");
                sw.WriteLine("        <Message>" + cMessage + "</Message>");
                sw.WriteLine("        <Ruta>" + PathFileXML + "</Ruta>");
                if (cModel == "SE")
                {
                    sw.WriteLine("        <IDCBaja>" + ConstanciaRecepcion + "</IDCBaja>");
                }
                sw.WriteLine("    </Exception>");
                sw.WriteLine("</Response>");
                sw.Close();
            }

        }
        /// <summary>
        /// Decodes constanciaRecepcion from base64 as a zip and saves each .xml entry to the CDR
        /// folder. For each entry it builds Code, Description or Message, Date, Time and CDRFile
        /// lines from the ApplicationResponse. The returned text starts at HasError and has no
        /// Response wrapper, which sendDocument supplies. Input that is not valid base64 throws to
        /// the caller.
        /// </summary>
        public string DesZip(string constanciaRecepcion, string Modelo, string Status, string OSE, string RutaXML, string NomXML, string cTicket)
        {
            string cResult = "";
            string content = "";
            string cResponseCode = "";
            string cIssueTime = "";
            string cResponseTime = "";
            string cResponseDesc = "";
            string cRecibe = "";

            using (MemoryStream memoryStream = new MemoryStream(Convert.FromBase64String(constanciaRecepcion)))
            using (ZipFile zip = ZipFile.Read(memoryStream))
                foreach (ZipEntry e in zip)
                    if (e.FileName.EndsWith(".xml") || e.FileName.EndsWith(".XML"))
                    {
                        using (var ms = new MemoryStream())
                        {
                            e.Extract(ms);
                            ms.Position = 0;
                            StreamReader sr = new StreamReader(ms);

                            content = sr.ReadToEnd();
                            // The entry name is checked by GetCDRPath before writing. This call
                            // sits outside the parse try, so a rejected name throws out of DesZip.
                            File.WriteAllText(GetCDRPath(e.FileName), content);
                            try
                            {
                                XmlDocument doc = new XmlDocument();
                                doc.LoadXml(content);
                                XmlNamespaceManager nsMgr = new XmlNamespaceManager(doc.NameTable);
                                nsMgr.AddNamespace("ar", "urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2");
                                nsMgr.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2");
                                nsMgr.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
                                // A missing node makes SelectSingleNode return null and InnerText
                                // throw; the catch below handles that case.
                                cResponseCode = doc.SelectSingleNode("/ar:ApplicationResponse/cac:DocumentResponse/cac:Response/cbc:ResponseCode", nsMgr).InnerText;
                                cResponseDesc = doc.SelectSingleNode("/ar:ApplicationResponse/cac:DocumentResponse/cac:Response/cbc:Description", nsMgr).InnerText;
                                cIssueTime = doc.SelectSingleNode("/ar:ApplicationResponse/cbc:ResponseDate", nsMgr).InnerText;
                                cResponseTime = doc.SelectSingleNode("/ar:ApplicationResponse/cbc:ResponseTime", nsMgr).InnerText;
                                cRecibe = doc.SelectSingleNode("/ar:ApplicationResponse/cbc:ID", nsMgr).InnerText;
                                // Response code "0" is written as success with a Description; any
                                // other code is written as an Exception block with a Message.
                                if (cResponseCode != "0")
                                {
                                    cResult += "    <HasError>True</HasError>" + Environment.NewLine;
                                    if (!string.IsNullOrEmpty(cTicket)) { cResult += "    <Ticket>" + cTicket + "</Ticket>" + Environment.NewLine; }
                                    cResult += "     <Exception>" + Environment.NewLine;
                                }
                                else
                                {
                                    cResult += "    <HasError>False</HasError>" + Environment.NewLine;
                                    // The Ticket line is written even when cTicket is empty,
                                    // unlike the error branch, which checks first.
                                    cResult += "    <Ticket>" + cTicket + "</Ticket>" + Environment.NewLine;
                                    cResult += "     <Message>" + Environment.NewLine;
                                }


                                cResult += "         <Code>" + cResponseCode + " </Code>" + Environment.NewLine;
                                // For SE, the IDCBaja value comes from the CDR's own ID, not from
                                // the ticket passed in.
                                if (Modelo == "SE")
                                {
                                    cResult += "         <IDCBaja>" + cRecibe + " </IDCBaja>" + Environment.NewLine;
                                    cResult += "         <Status>" + Status + " </Status>" + Environment.NewLine;
                                }

                                if (cResponseCode != "0")
                                {
                                    cResult += "         <Message>" + cResponseDesc + " </Message>" + Environment.NewLine;
                                }
                                else
                                {
                                    cResult += "         <Description>" + cResponseDesc + " </Description>" + Environment.NewLine;
                                }
                                cResult += "         <Date>" + cIssueTime + " </Date>" + Environment.NewLine;
                                cResult += "         <Time>" + cResponseTime + " </Time>" + Environment.NewLine;
                                cResult += "         <CDRFile>" + e.FileName + " </CDRFile>" + Environment.NewLine;
                                if (cResponseCode != "0")
                                {
                                    cResult += "     </Exception>" + Environment.NewLine;
                                }
                                else
                                {
                                    cResult += "     </Message>";
                                }
                            }
                            catch (Exception ex)
                            {
                                // On a parse failure, an error body is written to its own file
                                // built from RutaXML and NomXML, and cResult gets nothing for this
                                // entry.
                                StreamWriter sw = new StreamWriter(RutaXML + Path.GetFileNameWithoutExtension(NomXML) + ".xml.out");
                                string cMessage = "";
                                Console.WriteLine(ex.Message);
                                cMessage = ex.Message;

                                sw.WriteLine("    <HasError>True</HasError>");
                                sw.WriteLine("    <Exception>");
                                sw.WriteLine("        <Code>000</Code>");
                                sw.WriteLine("        <Message>" + cMessage + "</Message>");
                                sw.WriteLine("    </Exception>");
                                sw.WriteLine("</Response>");
                                sw.Close();
                            }
                        }
                    }

            return cResult;
        }

        /// <summary>
        /// Resolves a zip entry name under _PathCDR, or under the current directory when it is
        /// empty, and refuses names that resolve elsewhere. Example: base /out and entry R-1.xml
        /// give /out/R-1.xml, while ../x.xml resolves to /x.xml, fails the prefix check and throws
        /// InvalidDataException.
        /// </summary>
        private string GetCDRPath(string entryName)
        {
            string baseDir = Path.GetFullPath(string.IsNullOrEmpty(this._PathCDR) ? "." : this._PathCDR);
            string target = Path.GetFullPath(Path.Combine(baseDir, entryName));
            // The trailing separator keeps a sibling folder such as /out2 from passing as inside
            // /out.
            string prefix = baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) ? baseDir : baseDir + Path.DirectorySeparatorChar;
            // The comparison ignores case.
            if (!target.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidDataException("Nombre de archivo CDR no valido: " + entryName);
            }
            return target;
        }


    }

    /// <summary>
    /// Packs one in-memory file into a single-entry zip. Callers set File2Compress, NamedFile and
    /// NameFileZip, call GenZip, then read ZipFileGen.
    /// </summary>
    internal class clsZipFiles
    {
        public byte[] File2Compress;
        public string NameFileZip = "";
        public string NamedFile = "";
        public byte[] ZipFileGen;
        /// <summary>
        /// When true, GenZip also saves the archive at NameFileZip.
        /// </summary>
        public bool isDevelop;

        public clsZipFiles()
        {
            // Constructor predeterminado
        }

        public void GenZip()
        {
            MemoryStream msEntry = new MemoryStream(File2Compress);
            MemoryStream ms = new MemoryStream();

            // Any earlier zip at NameFileZip is removed first, even when isDevelop is false and no
            // new file will be written there.
            File.Delete(NameFileZip);
            using ( ZipFile zip = new ZipFile(NameFileZip) )
            {
                zip.AddEntry(NamedFile, msEntry);
                if(isDevelop)
                {
                    zip.Save(NameFileZip);
                }
                // The in-memory copy is always produced, and it is what sendDocument submits.
                zip.Save(ms);
                this.ZipFileGen = ms.ToArray();
            }
            msEntry.Close();
            ms.Close();
        }
    }

    /// <summary>
    /// Shape of the JSON body for the guide upload. Newtonsoft keeps the property names as written,
    /// giving {"archivo":{"nomArchivo":...,"arcGreZip":...,"hashZip":...}}.
    /// </summary>
    public class RequestEnviar
    {
        public Archivo archivo { get; set; }
    }

    public class Archivo
    {
        public string nomArchivo { get; set; }
        public string arcGreZip { get; set; }
        public string hashZip { get; set; }


        /// <summary>
        /// With these empty defaults, an unset field is serialized as "" rather than null.
        /// </summary>
        public Archivo()
        {
            nomArchivo = string.Empty;
            arcGreZip = string.Empty;
            hashZip = string.Empty;
        }
    }
    /// <summary>
    /// Holds the fields read from the envios query response; codRespuesta and indCdrGenerado decide
    /// the branch taken in sendDocument.
    /// </summary>
    internal class RespConsSUNAT
    {
        public string codRespuesta { get; set; }
        public Error error { get; set; }
        public string arcCdr { get; set; }
        public string indCdrGenerado { get; set; }
    }

    /// <summary>
    /// Filled from the error object of the envios response; sendDocument reads it when
    /// indCdrGenerado is "0".
    /// </summary>
    public class Error
    {
        public string numError { get; set; }
        public string desError { get; set; }

        public Error()
        {
            numError = string.Empty;
            desError = string.Empty;
        }
    }
    /// <summary>
    /// Upload response; only numTicket is read.
    /// </summary>
    internal class TicketSUNAT
    {
        public string numTicket { get; set; }
        public string fecRecepcion { get; set; }
    }
    /// <summary>
    /// Token response; access_token becomes the bearer value.
    /// </summary>
    internal class TokenSUNAT
    {
        public string access_token{ get; set; }
        public string token_type{ get; set; }
        public string expires_in { get; set; }
    }
    /// <summary>
    /// JSON carried in the text of a TCI fault detail; descripcion becomes the error message.
    /// </summary>
    internal class TCIRespuesta
    {
        public string traza { get; set; }
        public string descripcion { get; set; }
    }
}
