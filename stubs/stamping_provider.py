#!/usr/bin/env python3
"""Stand-in for the stamping provider (PAC) that 001_TimbradoElviNia calls.

It replaces the provider's SOAP 1.1 document/literal web services, test and production:
the stamping service (Autenticar, Timbrar, Cancelacion_1), the cancellation service
(ConsultarEstatusCFDI_1) and the cancellation-request service (Cancelacion40_1).
Each service answers at its own path for each environment, as 001's settings name them.
The server keeps while it runs, apart for each environment, the tokens it issued and the
CFDIs it stamped and cancelled, and answers from them.  The TimbreFiscalDigital it adds is
sealed with its own secret (HMAC-SHA256), not by the tax authority.

Start:  python3 stubs/stamping_provider.py --port 8733 --user usuario:contraseña [--user ...]
(--port 0 takes a free port; the first line printed is "listening on <port>".)
It also takes requests in proxy form (absolute URI), so it can stand as the [PROXY] host.
"""
import argparse
import base64
import datetime
import hashlib
import hmac
import http.server
import secrets
import sys
import threading
import urllib.parse
import uuid as uuidlib
import xml.etree.ElementTree as ET
from xml.dom import minidom
from xml.sax.saxutils import escape

SOAP_NS = "http://schemas.xmlsoap.org/soap/envelope/"
CFDI_NS = "http://www.sat.gob.mx/cfd/3"
TFD_NS = "http://www.sat.gob.mx/TimbreFiscalDigital"
XSI_NS = "http://www.w3.org/2001/XMLSchema-instance"
TFD_XSD = TFD_NS + " http://www.sat.gob.mx/sitio_internet/cfd/TimbreFiscalDigital/TimbreFiscalDigitalv11.xsd"
ACUSE_NS = "http://cancelacfd.sat.gob.mx"
RFC_PROV_CERTIF = "AAA010101AAA"
NO_CERTIFICADO_SAT = "30001000000400002495"

# path -> (environment, service); the operations each service answers are listed in OPERATIONS.
PATHS = {
    "/dev33/WSForcogsa": ("T", "timbrado"),
    "/v33/WSForcogsa": ("P", "timbrado"),
    "/dev33/WSCancelacion": ("T", "cancelacion"),
    "/v33/WSCancelacion": ("P", "cancelacion"),
    "/dev40/WSCancelacion40": ("T", "cancelacion40"),
    "/v40/WSCancelacion40": ("P", "cancelacion40"),
}
OPERATIONS = {
    "timbrado": ("Autenticar", "Timbrar", "Cancelacion_1"),
    "cancelacion": ("ConsultarEstatusCFDI_1",),
    "cancelacion40": ("Cancelacion40_1",),
}
MOTIVOS = ("01", "02", "03", "04")


def local(tag):
    return tag.rsplit("}", 1)[-1]


def child(el, name):
    for c in el:
        if local(c.tag) == name:
            return c
    return None


def text(el, name):
    c = child(el, name) if el is not None else None
    return (c.text or "").strip() if c is not None else ""


def fields(values):
    """Serializes (name, value) pairs as unqualified elements; None leaves the element out."""
    out = []
    for name, value in values:
        if isinstance(value, list):
            out.extend("<%s>%s</%s>" % (name, fields(v), name) for v in value)
        elif value is not None:
            out.append("<%s>%s</%s>" % (name, escape(value), name))
    return "".join(out)


def now():
    return datetime.datetime.now().strftime("%Y-%m-%dT%H:%M:%S")


class Provider:
    """The provider's state: users, and per environment the tokens and the stamped CFDIs."""

    def __init__(self, users):
        self.users = users
        self.secret = secrets.token_bytes(32)
        self.lock = threading.Lock()
        self.tokens = {"T": set(), "P": set()}
        self.stamped = {"T": {}, "P": {}}  # uuid -> {"emisor", "receptor", "cancelado"}

    def valid_user(self, usuario, password):
        return usuario in self.users and self.users[usuario] == password

    def accesos_ok(self, params):
        acc = child(params, "accesos")
        return acc is not None and self.valid_user(text(acc, "usuario"), text(acc, "password"))

    # --- stamping service -------------------------------------------------------------
    def Autenticar(self, env, p):
        if not self.valid_user(text(p, "usuario"), text(p, "password")):
            return [("mensaje", "Usuario o contraseña inválidos")]
        token = secrets.token_hex(16)
        self.tokens[env].add(token)
        return [("token", token)]

    def token_error(self, env, p):
        if not text(p, "token"):
            return [("mensaje", "Falta el token: autentíquese con un usuario y contraseña válidos")]
        if text(p, "token") not in self.tokens[env]:
            return [("mensaje", "Token inválido o expirado")]

    def Timbrar(self, env, p):
        error = self.token_error(env, p)
        if error:
            return error
        try:
            doc = minidom.parseString(text(p, "cfdi").encode("utf-8"))
        except Exception as ex:
            return [("mensaje", "El CFDI no es un XML válido: %s" % ex)]
        root = doc.documentElement
        if root.namespaceURI != CFDI_NS or root.localName != "Comprobante":
            return [("mensaje", "El documento no es un cfdi:Comprobante")]
        if root.getAttribute("Version") != "3.3":
            return [("mensaje", "La versión del CFDI no es 3.3")]
        emisor = root.getElementsByTagNameNS(CFDI_NS, "Emisor")
        if not emisor or not emisor[0].getAttribute("Rfc"):
            return [("mensaje", "El CFDI no contiene el RFC del Emisor")]
        if root.getElementsByTagNameNS(TFD_NS, "TimbreFiscalDigital"):
            return [("mensaje", "El CFDI ya fue timbrado previamente")]
        sello = root.getAttribute("Sello")
        if not sello:
            return [("mensaje", "El CFDI no contiene Sello")]
        receptor = root.getElementsByTagNameNS(CFDI_NS, "Receptor")
        uuid = str(uuidlib.uuid4()).upper()
        fecha = now()
        cadena = "||1.1|%s|%s|%s|%s|%s||" % (uuid, fecha, RFC_PROV_CERTIF, sello, NO_CERTIFICADO_SAT)
        sello_sat = base64.b64encode(hmac.new(self.secret, cadena.encode("utf-8"), hashlib.sha256).digest()).decode()
        prefix = root.prefix + ":" if root.prefix else ""
        complemento = [c for c in root.childNodes if c.nodeType == c.ELEMENT_NODE and c.localName == "Complemento"]
        if complemento:
            complemento = complemento[0]
        else:
            complemento = root.appendChild(doc.createElementNS(CFDI_NS, prefix + "Complemento"))
        tfd = complemento.appendChild(doc.createElementNS(TFD_NS, "tfd:TimbreFiscalDigital"))
        for name, value in (("xmlns:tfd", TFD_NS), ("xmlns:xsi", XSI_NS), ("xsi:schemaLocation", TFD_XSD),
                            ("Version", "1.1"), ("UUID", uuid), ("FechaTimbrado", fecha),
                            ("RfcProvCertif", RFC_PROV_CERTIF), ("SelloCFD", sello),
                            ("NoCertificadoSAT", NO_CERTIFICADO_SAT), ("SelloSAT", sello_sat)):
            tfd.setAttribute(name, value)
        with self.lock:
            self.stamped[env][uuid] = {"emisor": emisor[0].getAttribute("Rfc"),
                                       "receptor": receptor[0].getAttribute("Rfc") if receptor else "",
                                       "cancelado": False}
        return [("cfdi", doc.toxml(encoding="UTF-8").decode("utf-8"))]

    def acuse(self, rfc, fecha, uuids):
        folios = "".join("<Folios><UUID>%s</UUID><EstatusUUID>201</EstatusUUID></Folios>" % u for u in uuids)
        return ('<?xml version="1.0" encoding="utf-8"?><Acuse xmlns="%s" Fecha="%s" RfcEmisor="%s">%s</Acuse>'
                % (ACUSE_NS, escape(fecha or now()), escape(rfc), folios))

    def refusal(self, env, rfc, uuid):
        """Why uuid cannot be cancelled for rfc, or None."""
        rec = self.stamped[env].get(uuid.upper())
        if rec is None or rec["emisor"] != rfc:
            return "UUID %s no encontrado para el emisor %s" % (uuid, rfc)
        if rec["cancelado"]:
            return "UUID %s previamente cancelado" % uuid
        return None

    def Cancelacion_1(self, env, p):
        error = self.token_error(env, p)
        if error:
            return error
        if not text(p, "publicKey") or not text(p, "privateKey"):
            return [("mensaje", "No se recibieron el certificado y la llave privada")]
        rfc, uuids = text(p, "rfcEmisor"), [(f.text or "").strip() for f in p if local(f.tag) == "folios"]
        if not uuids:
            return [("mensaje", "No se indicaron folios a cancelar")]
        with self.lock:
            errors = [e for e in (self.refusal(env, rfc, u) for u in uuids) if e]
            if errors:
                return [("mensaje", "; ".join(errors))]
            for u in uuids:
                self.stamped[env][u.upper()]["cancelado"] = True
        return [("acuse", self.acuse(rfc, text(p, "fecha"), uuids))]

    # --- cancellation service ---------------------------------------------------------
    def ConsultarEstatusCFDI_1(self, env, p):
        if not self.accesos_ok(p):
            return [("codigoEstatus", "N - 601: Usuario o contraseña inválidos")]
        try:
            root = ET.fromstring(text(p, "xmlCFDI").encode("utf-8"))
        except ET.ParseError:
            return [("codigoEstatus", "N - 601: La expresión impresa proporcionada no es válida")]
        tfd = root.find(".//{%s}TimbreFiscalDigital" % TFD_NS)
        emisor, receptor = root.find("{%s}Emisor" % CFDI_NS), root.find("{%s}Receptor" % CFDI_NS)
        uuid = tfd.get("UUID", "").upper() if tfd is not None else ""
        rec = self.stamped[env].get(uuid)
        if (rec is None or emisor is None or rec["emisor"] != emisor.get("Rfc")
                or rec["receptor"] != (receptor.get("Rfc") if receptor is not None else "")):
            return [("codigoEstatus", "N - 602: Comprobante no encontrado"), ("esCancelable", ""),
                    ("estado", "No Encontrado"), ("estatusCancelacion", "")]
        if rec["cancelado"]:
            return [("codigoEstatus", "S - Comprobante obtenido satisfactoriamente."),
                    ("esCancelable", "No cancelable"), ("estado", "Cancelado"),
                    ("estatusCancelacion", "Cancelado sin aceptación")]
        return [("codigoEstatus", "S - Comprobante obtenido satisfactoriamente."),
                ("esCancelable", "Cancelable sin aceptación"), ("estado", "Vigente"), ("estatusCancelacion", "")]

    # --- cancellation-request service ---------------------------------------------------
    def Cancelacion40_1(self, env, p):
        if not self.accesos_ok(p):
            return [("codEstatus", "300"), ("mensaje", "Usuario o contraseña inválidos")]
        if not text(p, "publicKey") or not text(p, "privateKey"):
            return [("codEstatus", "301"), ("mensaje", "No se recibieron el certificado y la llave privada")]
        rfc = text(p, "rfcEmisor")
        folios = [child(f, "folio") for f in p if local(f.tag) == "folios"]
        folios = [f for f in folios if f is not None]
        if not folios:
            return [("codEstatus", "302"), ("mensaje", "No se indicaron folios a cancelar")]
        with self.lock:
            for f in folios:
                uuid, motivo, sustituto = text(f, "uuid"), text(f, "motivo"), text(f, "folioSustitucion")
                if motivo not in MOTIVOS:
                    return [("codEstatus", "303"), ("mensaje", "Motivo de cancelación '%s' no válido (01 a 04)" % motivo)]
                if motivo == "01" and (self.refusal(env, rfc, sustituto) or sustituto.upper() == uuid.upper()):
                    return [("codEstatus", "304"),
                            ("mensaje", "El motivo 01 requiere un folio de sustitución timbrado y vigente del emisor")]
                error = self.refusal(env, rfc, uuid)
                if error:
                    return [("codEstatus", "305"), ("mensaje", error)]
            uuids = [text(f, "uuid") for f in folios]
            for u in uuids:
                self.stamped[env][u.upper()]["cancelado"] = True
        return [("acuse", self.acuse(rfc, text(p, "fecha"), uuids)), ("codEstatus", "0"),
                ("folios", [[("estatusUUID", "201"), ("mensaje", "Solicitud de cancelación recibida"), ("uuid", u)]
                            for u in uuids]),
                ("mensaje", "Solicitud de cancelación realizada")]


def envelope(body):
    return ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s"><soap:Body>%s'
            '</soap:Body></soap:Envelope>' % (SOAP_NS, body)).encode("utf-8")


def fault(message):
    return envelope("<soap:Fault><faultcode>soap:Client</faultcode><faultstring>%s</faultstring></soap:Fault>"
                    % escape(message))


class Handler(http.server.BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    provider = None

    def do_POST(self):
        path = urllib.parse.urlsplit(self.path).path.rstrip("/")
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        if path not in PATHS:
            return self.reply(404, fault("No hay servicio en %s" % path))
        env, service = PATHS[path]
        try:
            soap_body = child(ET.fromstring(body), "Body")
            request = soap_body[0]
        except (ET.ParseError, TypeError, IndexError):
            return self.reply(500, fault("Solicitud SOAP mal formada"))
        operation = local(request.tag)
        if operation not in OPERATIONS[service]:
            return self.reply(500, fault("Operación %s desconocida en %s" % (operation, path)))
        answer = getattr(self.provider, operation)(env, request)
        ns = request.tag[1:].split("}")[0] if request.tag.startswith("{") else ""
        self.reply(200, envelope('<ns2:%sResponse xmlns:ns2="%s"><return>%s</return></ns2:%sResponse>'
                                 % (operation, ns, fields(answer), operation)))

    def reply(self, status, data):
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.log_date_time_string(), fmt % args))


def main():
    parser = argparse.ArgumentParser(description="Stand-in for the stamping provider's SOAP services")
    parser.add_argument("--port", type=int, default=8733)
    parser.add_argument("--user", action="append", default=[], metavar="USUARIO:CONTRASEÑA")
    args = parser.parse_args()
    users = dict(u.split(":", 1) for u in args.user)
    Handler.provider = Provider(users)
    server = http.server.ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    print("listening on %d" % server.server_address[1], flush=True)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
