#!/usr/bin/env python3
# Stand-in for the WELLARIO customer SOAP web service (called by CancelaNET's CLS_WELLARIO_BAL,
# URL and namespace in the book WebServiceConfig, key WellarioWebServiceConfig).
# A loopback SOAP 1.1 server with one operation, ComprobarFacturasaCancelar(origenComprobante,
# UUID, emisor, departamento). The verdict comes from its own data file (JSON object
# {"<UUID>": {"estado": 0, "mensaje": "..."}}, read on every call): estado 0 = the customer lets
# the invoice be cancelled; a UUID the file does not hold gets estado 1.
# Usage: python3 wellario.py --port 18091 --data wellario.json
import argparse, json, os
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, HTTPServer
from xml.sax.saxutils import escape

SOAP = "http://schemas.xmlsoap.org/soap/envelope/"


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            call = ET.fromstring(body).find("{%s}Body" % SOAP)[0]
        except Exception:
            return self.reply(400, self.fault("Solicitud SOAP mal formada."))
        ns, _, method = call.tag[1:].partition("}") if call.tag.startswith("{") else ("", "", call.tag)
        if method != "ComprobarFacturasaCancelar":
            return self.reply(500, self.fault("Operación desconocida: %s" % method))
        args = {child.tag.split("}")[-1]: (child.text or "").strip() for child in call}
        data = {}
        if os.path.exists(self.server.data):
            with open(self.server.data, encoding="utf-8") as f:
                data = {k.upper(): v for k, v in json.load(f).items()}
        verdict = data.get(args.get("UUID", "").upper(),
                           {"estado": 1, "mensaje": "El comprobante no está registrado para el emisor."})
        result = ("<wsn:ComprobarFacturasaCancelarResponse xmlns:wsn=\"%s\"><estado>%d</estado>"
                  "<mensaje>%s</mensaje></wsn:ComprobarFacturasaCancelarResponse>"
                  % (escape(ns), int(verdict["estado"]), escape(str(verdict["mensaje"]))))
        self.reply(200, result)

    def fault(self, text):
        return "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(text)

    def reply(self, status, inner):
        out = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s"><soap:Body>%s'
               '</soap:Body></soap:Envelope>' % (SOAP, inner)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(out)))
        self.end_headers()
        self.wfile.write(out)

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    p = argparse.ArgumentParser()
    p.add_argument("--port", type=int, required=True)
    p.add_argument("--data", required=True)
    a = p.parse_args()
    server = HTTPServer(("127.0.0.1", a.port), Handler)
    server.data = a.data
    server.serve_forever()
