#!/usr/bin/env python3
"""Stand-in for the AEAT VeriFactu SOAP service: an HTTP service on 127.0.0.1 (port 18080 unless
given) that takes the RegFactuSistemaFacturacion envelope that VeriFactuComposerAlta10 builds and
answers from the request itself:
  - not XML, or a required element missing: a SOAP Fault whose faultstring carries Codigo[4102];
  - a Huella that differs from the one computed from the record and its previous fingerprint: 2000;
  - a recipient NIF whose control character is wrong (NIF, NIE and CIF checks): 1108;
  - an invoice (emitter, series, date) already accepted, sent again without Subsanacion S: 3000;
  - otherwise Correcto, and the invoice is remembered (in memory, for the life of the process).
Faults come back with HTTP 500, as SOAP 1.1 sends them.  Usage: aeat_standin.py [port]"""
import hashlib, re, sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

WS = "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/"
SI = "{" + WS + "SuministroInformacion.xsd}"
SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
REQUIRED = ["IDFactura/" + SI + "IDEmisorFactura", "IDFactura/" + SI + "NumSerieFactura",
            "IDFactura/" + SI + "FechaExpedicionFactura", "TipoFactura", "ImporteTotal",
            "FechaHoraHusoGenRegistro", "Huella"]
accepted = set()


def text(node, path):
    found = node.find(SI + path)
    return None if found is None or found.text is None else found.text.strip()


def valid_nif(nif):
    nif = nif.upper()
    m = re.fullmatch(r"(\d{8}|[XYZ]\d{7})([A-Z])", nif)
    if m:
        number = int(m.group(1).replace("X", "0").replace("Y", "1").replace("Z", "2"))
        return "TRWAGMYFPDXBNJZSQVHLCKE"[number % 23] == m.group(2)
    m = re.fullmatch(r"([ABCDEFGHJNPQRSUVW])(\d{7})([0-9A-J])", nif)
    if not m:
        return False
    digits = [int(c) for c in m.group(2)]
    total = sum(digits[1::2]) + sum(sum(divmod(2 * d, 10)) for d in digits[0::2])
    control = (10 - total % 10) % 10
    if m.group(1) in "PQRSNW":
        return m.group(3) == "JABCDEFGHI"[control]
    if m.group(1) in "ABEH":
        return m.group(3) == str(control)
    return m.group(3) in (str(control), "JABCDEFGHI"[control])


def answer(body):
    try:
        alta = ET.fromstring(body).find(".//" + SI + "RegistroAlta")
    except ET.ParseError as e:
        return fault("4102", "El XML no es valido: " + str(e))
    if alta is None:
        return fault("4102", "Falta el elemento RegistroAlta.")
    missing = [p.split("}")[-1] for p in REQUIRED if not text(alta, p)]
    if missing:
        return fault("4102", "Faltan elementos obligatorios: " + ", ".join(missing))
    key = tuple(text(alta, p) for p in REQUIRED[:3])
    computed = hashlib.sha256((
        "IDEmisorFactura=%s&NumSerieFactura=%s&FechaExpedicionFactura=%s" % key +
        "&TipoFactura=" + text(alta, "TipoFactura") + "&CuotaTotal=" + (text(alta, "CuotaTotal") or "") +
        "&ImporteTotal=" + text(alta, "ImporteTotal") +
        "&Huella=" + (text(alta, "Encadenamiento/" + SI + "RegistroAnterior/" + SI + "Huella") or "") +
        "&FechaHoraHusoGenRegistro=" + text(alta, "FechaHoraHusoGenRegistro")).encode("utf-8")).hexdigest().upper()
    if computed != text(alta, "Huella"):
        return result(key, "2000", "El calculo de la huella suministrada es incorrecta.")
    for nif in alta.iterfind(SI + "Destinatarios/" + SI + "IDDestinatario/" + SI + "NIF"):
        if not valid_nif(nif.text or ""):
            return result(key, "1108", "El NIF del IDDestinatario no esta identificado: " + (nif.text or ""))
    if key in accepted and text(alta, "Subsanacion") != "S":
        return result(key, "3000", "Registro de facturacion duplicado.")
    accepted.add(key)
    return result(key, None, None)


def fault(code, message):
    return ('<env:Envelope xmlns:env="%s"><env:Body><env:Fault><faultcode>env:Client</faultcode>'
            '<faultstring>Codigo[%s].%s</faultstring></env:Fault></env:Body></env:Envelope>' % (SOAP, code, esc(message)))


def result(key, code, message):
    error = "" if code is None else ("<tikR:CodigoErrorRegistro>%s</tikR:CodigoErrorRegistro>"
                                     "<tikR:DescripcionErrorRegistro>%s</tikR:DescripcionErrorRegistro>" % (code, esc(message)))
    estado = "Correcto" if code is None else "Incorrecto"
    return ('<env:Envelope xmlns:env="%s"><env:Body><tikR:RespuestaRegFactuSistemaFacturacion xmlns:tikR="%s" '
            'xmlns:tik="%s"><tikR:EstadoEnvio>%s</tikR:EstadoEnvio><tikR:RespuestaLinea><tikR:IDFactura>'
            '<tik:IDEmisorFactura>%s</tik:IDEmisorFactura><tik:NumSerieFactura>%s</tik:NumSerieFactura>'
            '<tik:FechaExpedicionFactura>%s</tik:FechaExpedicionFactura></tikR:IDFactura>'
            '<tikR:EstadoRegistro>%s</tikR:EstadoRegistro>%s</tikR:RespuestaLinea>'
            '</tikR:RespuestaRegFactuSistemaFacturacion></env:Body></env:Envelope>'
            % (SOAP, WS + "RespuestaSuministro.xsd", WS + "SuministroInformacion.xsd", estado,
               *(esc(k) for k in key), estado, error))


def esc(s):
    return s.replace("&", "&amp;").replace("<", "&lt;").replace(">", "&gt;")


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        reply = answer(self.rfile.read(int(self.headers.get("Content-Length") or 0))).encode("utf-8")
        self.send_response(500 if b"<env:Fault>" in reply else 200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(reply)))
        self.end_headers()
        self.wfile.write(reply)


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 18080), Handler).serve_forever()
