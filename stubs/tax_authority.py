#!/usr/bin/env python3
"""Stand-in for the tax authority's web services that 004_SunatConServices calls (its SOAP
billService for invoices, notes, summaries, voided lists, dispatch guides and other CPE, the
billConsultService CDR query, the dispatch-guide REST API with its token service) and for the
OSE provider TCI's billService3.svc. The real services cannot be had here; this one does the
checks and keeps the state itself while it runs.

It is an HTTPS proxy on 127.0.0.1: the program keeps the addresses that clsSunat names and is
started with HTTPS_PROXY=http://127.0.0.1:<port> and SSL_CERT_FILE=<the CA file written here>.
At start it makes a CA and one certificate for those hosts (openssl), writes the CA file (the
machine's bundle plus this CA), answers CONNECT for those hosts, terminates TLS and serves the
calls. The certificate names a CRL that it serves over plain HTTP, so revocation checks pass.

  python3 stubs/tax_authority.py --port 8089 --ca-file /tmp/sunat-ca.pem \
      --user 20100000001MODDATOS:moddatos --gre id:secret:20100000001MODDATOS:moddatos --delay 8
"""
import argparse, base64, hashlib, http.server, io, json, os, re, shutil, socketserver, ssl
import subprocess, sys, tempfile, threading, time, urllib.parse, uuid, zipfile
import xml.etree.ElementTree as ET
from xml.sax.saxutils import escape

HOSTS = ["e-beta.sunat.gob.pe", "e-factura.sunat.gob.pe", "e-guiaremision.sunat.gob.pe",
         "www.sunat.gob.pe", "ose.pe", "ose-test.com", "gre-test.nubefact.com",
         "api-seguridad.sunat.gob.pe", "api-cpe.sunat.gob.pe"]


def make_certificates(work, port, ca_file):
    """Makes a CA (its name unique to this start), a certificate for HOSTS and an empty CRL."""
    def run(*args):
        subprocess.run(["openssl", *args], cwd=work, check=True, capture_output=True)
    cn = "Tax authority stand-in CA " + uuid.uuid4().hex[:12]
    run("req", "-x509", "-newkey", "rsa:2048", "-nodes", "-keyout", "ca.key", "-out", "ca.pem",
        "-days", "30", "-subj", "/CN=" + cn, "-addext", "basicConstraints=critical,CA:TRUE",
        "-addext", "keyUsage=critical,keyCertSign,cRLSign")
    with open(os.path.join(work, "ca.cnf"), "w") as f:
        f.write("[ca]\ndefault_ca=d\n[d]\ndatabase=index.txt\ncrlnumber=crlnumber\n"
                "default_md=sha256\ndefault_crl_days=30\n"
                "[srv]\nbasicConstraints=CA:FALSE\nkeyUsage=critical,digitalSignature,keyEncipherment\n"
                "extendedKeyUsage=serverAuth\nsubjectAltName=" + ",".join("DNS:" + h for h in HOSTS) +
                "\ncrlDistributionPoints=URI:http://127.0.0.1:%d/ca.crl\n" % port)
    open(os.path.join(work, "index.txt"), "w").close()
    with open(os.path.join(work, "crlnumber"), "w") as f:
        f.write("01\n")
    run("req", "-newkey", "rsa:2048", "-nodes", "-keyout", "srv.key", "-out", "srv.csr",
        "-subj", "/CN=" + HOSTS[0])
    run("x509", "-req", "-in", "srv.csr", "-CA", "ca.pem", "-CAkey", "ca.key", "-CAcreateserial",
        "-out", "srv.pem", "-days", "30", "-extfile", "ca.cnf", "-extensions", "srv")
    run("ca", "-gencrl", "-config", "ca.cnf", "-keyfile", "ca.key", "-cert", "ca.pem", "-out", "ca.crl.pem")
    run("crl", "-in", "ca.crl.pem", "-outform", "DER", "-out", "ca.crl")
    paths = ssl.get_default_verify_paths()
    machine = next((p for p in (paths.cafile, paths.openssl_cafile) if p and os.path.exists(p)), None)
    with open(ca_file, "w") as out:
        if machine and os.path.abspath(machine) != os.path.abspath(ca_file):
            with open(machine) as f:
                out.write(f.read().rstrip("\n") + "\n")
        with open(os.path.join(work, "ca.pem")) as f:
            out.write(f.read())
    ctx = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    ctx.load_cert_chain(os.path.join(work, "srv.pem"), os.path.join(work, "srv.key"))
    with open(os.path.join(work, "ca.crl"), "rb") as f:
        return ctx, f.read()


NS = {"soap": "http://schemas.xmlsoap.org/soap/envelope/",
      "cbc": "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2",
      "ds": "http://www.w3.org/2000/09/xmldsig#"}
SERVICE_NS = "http://service.sunat.gob.pe"
NAMES = {"01": "Factura", "03": "Boleta de Venta", "07": "Nota de Credito", "08": "Nota de Debito",
         "09": "Guia de Remision Remitente", "31": "Guia de Remision Transportista",
         "20": "Comprobante de Retencion", "40": "Comprobante de Percepcion",
         "RC": "Resumen diario", "RA": "Comunicacion de baja", "RR": "Resumen de reversiones"}
ROOTS = {"Invoice": None, "CreditNote": "07", "DebitNote": "08", "DespatchAdvice": None,
         "Retention": "20", "Perception": "40", "SummaryDocuments": "RC", "VoidedDocuments": None}
# What each SOAP address takes: (host, path) -> (service, document types it takes)
BILLS, SUMMARIES = ("01", "03", "07", "08"), ("RC", "RA")
SERVICES = {
    ("e-beta.sunat.gob.pe", "/ol-ti-itcpfegem-beta/billService"): ("bill", BILLS + SUMMARIES),
    ("e-factura.sunat.gob.pe", "/ol-ti-itcpfegem/billService"): ("bill", BILLS + SUMMARIES),
    ("e-beta.sunat.gob.pe", "/ol-ti-itemision-guia-gem-beta/billService"): ("bill", ("09", "31")),
    ("e-guiaremision.sunat.gob.pe", "/ol-ti-itemision-guia-gem/billService"): ("bill", ("09", "31")),
    ("e-beta.sunat.gob.pe", "/ol-ti-itemision-otroscpe-gem-beta/billService"): ("bill", ("20", "40", "RA", "RR")),
    ("www.sunat.gob.pe", "/ol-ti-itemision-otroscpe-gem/billService"): ("bill", ("20", "40", "RA", "RR")),
    ("ose-test.com", "/ol-ti-itcpe/billService3.svc"): ("bill", BILLS + SUMMARIES),
    ("ose.pe", "/ol-ti-itcpe/billService3.svc"): ("bill", BILLS + SUMMARIES),
    ("e-factura.sunat.gob.pe", "/ol-it-wsconscpegem/billConsultService"): ("consult", ()),
}
GRE_AUTH = ("gre-test.nubefact.com", "api-seguridad.sunat.gob.pe")
GRE_API = ("gre-test.nubefact.com", "api-cpe.sunat.gob.pe")


class Refused(Exception):
    """A request or document that breaks a rule: code and description for the answer."""
    def __init__(self, code, message):
        super().__init__(message)
        self.code, self.message = code, message


def local(tag):
    return tag.rsplit("}", 1)[-1]


def find_local(root, name):
    return next((e for e in root.iter() if local(e.tag) == name), None)


def read_document(file_name, zipped, types):
    """Checks a zip as the tax authority takes it; returns (ruc, type, series, number, ID, fault).
    A broken package raises Refused (a fault); fault is the Refused that the CDR of a document
    whose content breaks a rule reports, else None."""
    m = re.fullmatch(r"(\d{11})-(\w{2})-(\w{1,8})-(\d{1,8})\.zip", file_name or "")
    if not m:
        raise Refused("0151", "El nombre del archivo ZIP es incorrecto: %s" % file_name)
    ruc, tipo, serie, numero = m.groups()
    if tipo not in types:
        raise Refused("0159", "Este servicio no recibe documentos de tipo %s" % tipo)
    try:
        with zipfile.ZipFile(io.BytesIO(zipped)) as z:
            entries = [i for i in z.infolist() if not i.is_dir()]
            if len(entries) != 1:
                raise Refused("0155", "El archivo ZIP debe contener un solo XML")
            if entries[0].filename.upper() != file_name[:-4].upper() + ".XML":
                raise Refused("0161", "El nombre del XML no coincide con el del ZIP: %s" % entries[0].filename)
            data = z.read(entries[0])
    except zipfile.BadZipFile:
        raise Refused("0156", "El archivo ZIP esta corrupto")
    try:
        root = ET.fromstring(data)
    except ET.ParseError as e:
        raise Refused("0306", "No se puede leer el XML: %s" % e)
    if root.find(".//ds:Signature", NS) is None:
        raise Refused("0305", "El XML no contiene firma digital (ds:Signature)")
    doc_id = root.findtext("cbc:ID", "", NS).strip()
    kind = local(root.tag)
    code = ROOTS.get(kind, "?")
    if kind == "Invoice":
        code = root.findtext("cbc:InvoiceTypeCode", "", NS).strip()
    elif kind == "DespatchAdvice":
        code = root.findtext("cbc:DespatchAdviceTypeCode", "", NS).strip()
    elif kind == "VoidedDocuments" and tipo in ("RA", "RR"):
        code = tipo
    fault, expected = None, file_name[12:-4] if tipo in ("RC", "RA", "RR") else "%s-%s" % (serie, numero)
    if code != tipo:
        fault = Refused("1003", "El XML (%s %s) no es un documento de tipo %s" % (kind, code, tipo))
    elif doc_id != expected:
        fault = Refused("1001", "El ID %s no coincide con el nombre del archivo %s" % (doc_id, file_name))
    elif not any(ruc == (e.text or "").strip() for p in root if local(p.tag).endswith(("SupplierParty", "AgentParty"))
                 for e in p.iter()):
        fault = Refused("1034", "El RUC %s del nombre del archivo no es el del emisor" % ruc)
    return ruc, tipo, serie, numero, doc_id, fault


def make_cdr(name, cdr_id, ruc, doc_id, tipo, fault):
    """The CDR: R-<name>.zip holding R-<name>.xml, an ApplicationResponse."""
    now = time.localtime()
    if fault:
        code, text = fault.code, "El comprobante %s (%s) ha sido rechazado: %s" % (doc_id, NAMES.get(tipo, tipo), fault.message)
    else:
        code, text = "0", "El comprobante %s (%s) ha sido aceptado" % (doc_id, NAMES.get(tipo, tipo))
    xml = ('<?xml version="1.0" encoding="UTF-8"?>\n'
           '<ar:ApplicationResponse xmlns:ar="urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2" '
           'xmlns:cac="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2" '
           'xmlns:cbc="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2">'
           '<cbc:UBLVersionID>2.0</cbc:UBLVersionID><cbc:CustomizationID>1.0</cbc:CustomizationID>'
           '<cbc:ID>%s</cbc:ID><cbc:IssueDate>%s</cbc:IssueDate><cbc:ResponseDate>%s</cbc:ResponseDate>'
           '<cbc:ResponseTime>%s</cbc:ResponseTime>'
           '<cac:ReceiverParty><cac:PartyIdentification><cbc:ID>%s</cbc:ID></cac:PartyIdentification></cac:ReceiverParty>'
           '<cac:DocumentResponse><cac:Response><cbc:ReferenceID>%s</cbc:ReferenceID>'
           '<cbc:ResponseCode>%s</cbc:ResponseCode><cbc:Description>%s</cbc:Description></cac:Response>'
           '<cac:DocumentReference><cbc:ID>%s</cbc:ID></cac:DocumentReference></cac:DocumentResponse>'
           '</ar:ApplicationResponse>\n') % (
        cdr_id, time.strftime("%Y-%m-%d", now), time.strftime("%Y-%m-%d", now), time.strftime("%H:%M:%S", now),
        ruc, doc_id, code, escape(text), doc_id)
    out = io.BytesIO()
    with zipfile.ZipFile(out, "w", zipfile.ZIP_DEFLATED) as z:
        z.writestr("R-%s.xml" % name, xml)
    return out.getvalue()


class State:
    """What the stand-in issued while it runs: CDRs by document, tickets, tokens."""
    def __init__(self, users, gre, delay, gre_delay):
        self.users, self.gre, self.delay, self.gre_delay = users, gre, delay, gre_delay
        self.lock = threading.Lock()
        self.cdrs = {}      # (ruc, type, series, number) -> CDR zip
        self.tickets = {}   # ticket -> (time issued, CDR zip, status code once processed)
        self.tokens = {}    # access token -> (expiry, user name)
        self.guides = {}    # GRE ticket -> (time issued, token user, CDR zip or None, Refused or None)
        self.serial = int(time.time() * 1000)

    def next_id(self):
        with self.lock:
            self.serial += 1
            return str(self.serial)


def ruc_of_user(user):
    return user[:11] if re.match(r"\d{11}", user) else None


class Handler(http.server.BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    host = None  # the tunnel's host once CONNECT has been answered

    def log_message(self, fmt, *args):
        if self.server.verbose:
            sys.stderr.write("%s %s\n" % (self.host or "-", fmt % args))

    def do_CONNECT(self):
        host, _, port = self.path.rpartition(":")
        if host not in HOSTS or port != "443":
            self.reply(403, b"unknown host", "text/plain")
            self.close_connection = True
            return
        self.send_response(200, "Connection established")
        self.end_headers()
        self.wfile.flush()
        self.connection = self.server.tls.wrap_socket(self.connection, server_side=True)
        self.rfile = self.connection.makefile("rb")
        self.wfile = socketserver._SocketWriter(self.connection)
        self.host = host
        self.close_connection = False

    def reply(self, code, body, ctype):
        if isinstance(body, str):
            body = body.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def body(self):
        n = int(self.headers.get("Content-Length") or 0)
        return self.rfile.read(n) if n else b""

    def json(self, code, obj):
        self.reply(code, json.dumps(obj), "application/json")

    def do_GET(self):
        path = self.path.split("?")[0]
        if self.host is None:
            if path.endswith("/ca.crl"):
                return self.reply(200, self.server.crl, "application/pkix-crl")
            return self.reply(404, b"not found", "text/plain")
        m = re.fullmatch(r"/v1/contribuyente/gem/comprobantes/envios/([^/]+)", path)
        if self.host in GRE_API and m:
            return self.gre_status(m.group(1))
        self.reply(404, b"not found", "text/plain")

    def do_POST(self):
        path, body = self.path.split("?")[0], self.body()
        service = SERVICES.get((self.host, path))
        if service:
            return self.soap(service, body)
        m = re.fullmatch(r"/v1/clientessol/([^/]+)/oauth2/token/?", path)
        if self.host in GRE_AUTH and m:
            return self.gre_token(m.group(1), body)
        m = re.fullmatch(r"/v1/contribuyente/gem/comprobantes/([^/]+)", path)
        if self.host in GRE_API and m:
            return self.gre_send(m.group(1), body)
        self.reply(404, b"not found", "text/plain")

    # --- SOAP billService and billConsultService ---
    def soap(self, service, body):
        if self.server.verbose:
            sys.stderr.write(body.decode("utf-8", "replace")[:2000] + "\n")
        try:
            env = ET.fromstring(body)
            op = next(iter(env.find("soap:Body", NS)))
        except (ET.ParseError, TypeError, StopIteration):
            return self.fault(Refused("0300", "Mensaje SOAP no valido"))
        args = {e.tag: (e.text or "").strip() for e in op.iter()}  # unqualified parts, as the service reads them
        user, password = find_local(env, "Username"), find_local(env, "Password")
        user = (user.text or "") if user is not None else ""
        if user not in self.server.state.users or self.server.state.users[user] != (password.text if password is not None else None):
            return self.fault(Refused("0102", "Usuario o contrasena incorrectos"))
        name, kind, types = local(op.tag), service[0], service[1]
        try:
            if kind == "bill" and name == "sendBill":
                return self.send_bill(args, types, user)
            if kind == "bill" and name == "sendSummary":
                return self.send_summary(args, types, user)
            if kind == "bill" and name == "getStatus":
                return self.get_status(args.get("ticket", ""))
            if kind == "consult" and name == "getStatusCdr":
                return self.get_status_cdr(args)
            raise Refused("0200", "Operacion no atendida por este servicio: %s" % name)
        except Refused as e:
            return self.fault(e)

    def check_package(self, args, types, user):
        try:
            zipped = base64.b64decode(args.get("contentFile", ""), validate=True)
        except ValueError:
            raise Refused("0155", "El contenido del archivo no es base64")
        doc = read_document(args.get("fileName"), zipped, types)
        if ruc_of_user(user) not in (None, doc[0]):
            raise Refused("0154", "El RUC del archivo no corresponde al usuario %s" % user)
        return doc

    def send_bill(self, args, types, user):
        state = self.server.state
        ruc, tipo, serie, numero, doc_id, fault = self.check_package(args, types, user)
        if tipo in SUMMARIES + ("RR",):
            raise Refused("0159", "Un %s se envia con sendSummary" % NAMES[tipo])
        key = (ruc, tipo, serie, int(numero))
        cdr = make_cdr(args["fileName"][:-4], state.next_id(), ruc, doc_id, tipo, fault)
        with state.lock:
            if key in state.cdrs:
                raise Refused("1033", "El comprobante %s fue registrado previamente" % doc_id)
            state.cdrs[key] = cdr
        self.soap_reply("sendBillResponse", "applicationResponse", base64.b64encode(cdr).decode())

    def send_summary(self, args, types, user):
        state = self.server.state
        ruc, tipo, serie, numero, doc_id, fault = self.check_package(args, types, user)
        if tipo not in SUMMARIES + ("RR",):
            raise Refused("0159", "Un %s se envia con sendBill" % NAMES.get(tipo, tipo))
        ticket = state.next_id()
        with state.lock:
            state.tickets[ticket] = (time.time(), make_cdr(args["fileName"][:-4], ticket, ruc, doc_id, tipo, fault),
                                     "99" if fault else "0")
        self.soap_reply("sendSummaryResponse", "ticket", ticket)

    def get_status(self, ticket):
        issued = self.server.state.tickets.get(ticket)
        if issued is None:
            raise Refused("0127", "El ticket %s no existe" % ticket)
        if time.time() - issued[0] < self.server.state.delay:
            return self.soap_reply("getStatusResponse", "status", "<br:statusCode>98</br:statusCode>")
        self.soap_reply("getStatusResponse", "status", "<br:statusCode>%s</br:statusCode><br:content>%s</br:content>"
                        % (issued[2], base64.b64encode(issued[1]).decode()))

    def get_status_cdr(self, args):
        try:
            key = (args["rucComprobante"], args["tipoComprobante"], args["serieComprobante"],
                   int(args["numeroComprobante"]))
        except (KeyError, ValueError):
            raise Refused("0200", "Faltan datos del comprobante")
        cdr = self.server.state.cdrs.get(key)
        if cdr is None:
            return self.soap_reply("getStatusCdrResponse", "statusCdr", "<br:statusCode>0011</br:statusCode>"
                                   "<br:statusMessage>El comprobante no existe</br:statusMessage>")
        self.soap_reply("getStatusCdrResponse", "statusCdr", "<br:statusCode>0004</br:statusCode><br:statusMessage>"
                        "La constancia existe</br:statusMessage><br:content>%s</br:content>" % base64.b64encode(cdr).decode())

    def soap_reply(self, wrapper, part, inner):
        """Answers as 004's clients read it: the return part (in the service's namespace) holds
        their response class, whose one member is unqualified."""
        self.reply(200, '<?xml version="1.0" encoding="UTF-8"?><soap-env:Envelope xmlns:soap-env="%s">'
                   '<soap-env:Body><br:%s xmlns:br="%s"><br:%s><%s>%s</%s></br:%s></br:%s></soap-env:Body>'
                   '</soap-env:Envelope>' % (NS["soap"], wrapper, SERVICE_NS, part, part, inner, part, part, wrapper),
                   "text/xml; charset=utf-8")

    def fault(self, e, prefix="Client"):
        if self.host in ("ose.pe", "ose-test.com"):  # TCI: the code as faultstring, JSON in the detail
            detail = json.dumps({"traza": uuid.uuid4().hex, "descripcion": e.message})
            code, text, detail = prefix, e.code, "<detail><message>%s</message></detail>" % escape(detail)
        else:
            code, text, detail = "%s.%s" % (prefix, e.code), e.message, ""
        self.reply(500, '<?xml version="1.0" encoding="UTF-8"?><soap-env:Envelope xmlns:soap-env="%s">'
                   '<soap-env:Body><soap-env:Fault><faultcode>soap-env:%s</faultcode><faultstring>%s</faultstring>'
                   '%s</soap-env:Fault></soap-env:Body></soap-env:Envelope>' % (NS["soap"], code, escape(text), detail),
                   "text/xml; charset=utf-8")

    # --- dispatch-guide REST API ---
    def gre_token(self, client_id, body):
        state = self.server.state
        form = {k: v[0] for k, v in urllib.parse.parse_qs(body.decode("utf-8")).items()}
        cred = state.gre.get(client_id)
        if form.get("grant_type") != "password" or form.get("client_id") != client_id or cred is None \
                or cred != (form.get("client_secret"), form.get("username"), form.get("password")):
            return self.json(401, {"error": "invalid_client", "error_description": "Credenciales no validas"})
        token = uuid.uuid4().hex + uuid.uuid4().hex
        with state.lock:
            state.tokens[token] = (time.time() + 3600, form["username"])
        self.json(200, {"access_token": token, "token_type": "JWT", "expires_in": 3600})

    def bearer(self):
        auth = self.headers.get("Authorization", "")
        issued = self.server.state.tokens.get(auth[7:]) if auth.startswith("Bearer ") else None
        if issued is None or issued[0] < time.time():
            self.json(401, {"cod": "401", "msg": "No autorizado"})
            return None
        return issued[1]

    def gre_send(self, name, body):
        user = self.bearer()
        if user is None:
            return
        try:
            archivo = json.loads(body)["archivo"]
            zipped = base64.b64decode(archivo["arcGreZip"], validate=True)
            errors = []
            if archivo["nomArchivo"] != name + ".zip":
                errors.append({"cod": "1001", "msg": "nomArchivo no coincide con el recurso %s" % name})
            if hashlib.sha256(zipped).hexdigest() != str(archivo["hashZip"]).lower():
                errors.append({"cod": "1002", "msg": "hashZip no es el SHA-256 del archivo"})
        except (ValueError, KeyError, TypeError):
            errors = [{"cod": "1000", "msg": "El cuerpo no es {archivo:{nomArchivo, arcGreZip, hashZip}}"}]
        if errors:
            return self.json(422, {"cod": "422", "msg": "Unprocessable Entity", "errors": errors})
        cdr = fault = None
        try:
            ruc, tipo, serie, numero, doc_id, fault = read_document(name + ".zip", zipped, ("09", "31"))
            if ruc_of_user(user) not in (None, ruc):
                fault = Refused("0154", "El RUC del archivo no corresponde al usuario %s" % user)
            if not fault:
                cdr = make_cdr(name, self.server.state.next_id(), ruc, doc_id, tipo, None)
        except Refused as e:
            fault = e
        ticket = str(uuid.uuid4())
        with self.server.state.lock:
            self.server.state.guides[ticket] = (time.time(), user, cdr, fault)
        self.json(200, {"numTicket": ticket, "fecRecepcion": time.strftime("%Y-%m-%dT%H:%M:%S")})

    def gre_status(self, ticket):
        user = self.bearer()
        if user is None:
            return
        guide = self.server.state.guides.get(ticket)
        if guide is None or ruc_of_user(guide[1]) != ruc_of_user(user):
            return self.json(404, {"cod": "404", "msg": "El ticket %s no existe" % ticket})
        if time.time() - guide[0] < self.server.state.gre_delay:
            return self.json(200, {"codRespuesta": "98"})
        if guide[3]:
            return self.json(200, {"codRespuesta": "99", "indCdrGenerado": "0",
                                   "error": {"numError": guide[3].code, "desError": guide[3].message}})
        self.json(200, {"codRespuesta": "0", "indCdrGenerado": "1", "arcCdr": base64.b64encode(guide[2]).decode()})


class Server(socketserver.ThreadingMixIn, http.server.HTTPServer):
    daemon_threads = True
    allow_reuse_address = True


def main():
    ap = argparse.ArgumentParser(description=__doc__.split("\n\n")[0])
    ap.add_argument("--port", type=int, default=int(os.environ.get("TAX_AUTHORITY_PORT", "8089")))
    ap.add_argument("--ca-file", default=os.environ.get("TAX_AUTHORITY_CA_FILE", "sunat-ca.pem"),
                    help="where to write the CA bundle for SSL_CERT_FILE")
    ap.add_argument("--user", action="append", default=[], metavar="NAME:PASSWORD",
                    help="a SOAP user (WS-Security UsernameToken); repeat for more")
    ap.add_argument("--gre", action="append", default=[], metavar="CLIENT_ID:SECRET:USER:PASSWORD",
                    help="a client of the dispatch-guide REST API; repeat for more")
    ap.add_argument("--delay", type=float, default=8, help="seconds a summary ticket stays at 98")
    ap.add_argument("--gre-delay", type=float, default=0, help="seconds a dispatch guide stays at 98")
    ap.add_argument("--verbose", action="store_true")
    a = ap.parse_args()
    users = dict(u.split(":", 1) for u in a.user)
    gre = {c[0]: tuple(c[1:]) for c in (g.split(":", 3) for g in a.gre)}
    work = tempfile.mkdtemp(prefix="tax-authority-")
    srv = Server(("127.0.0.1", a.port), Handler)
    port = srv.server_address[1]
    try:
        srv.tls, srv.crl = make_certificates(work, port, os.path.abspath(a.ca_file))
    finally:
        shutil.rmtree(work, ignore_errors=True)
    srv.verbose = a.verbose
    srv.state = State(users, gre, a.delay, a.gre_delay)
    print("tax authority stand-in listening on 127.0.0.1:%d, CA file %s" % (port, os.path.abspath(a.ca_file)), flush=True)
    try:
        srv.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
