#!/usr/bin/env python3
"""Stand-in for SAT's CFDI status service (ConsultaCFDIService, SOAP) and for the PAC
cancellation services that CFDLib calls (cancel, consult, accept/reject, pending requests).

One HTTP server on 127.0.0.1. It answers only from its own store (a JSON file in --data):
the CFDIs it knows, their status and cancellability, the cancellation requests waiting for the
receiver's answer and a log of every PAC operation it received.

  python3 stubs/SatPac/satpac.py --port 18080 --data /tmp/satpac

Endpoints
  POST /ConsultaCFDIService.svc   SOAP Consulta(expresionImpresa "?re=..&rr=..&tt=..&id=..")
  POST /pac/<provider>/cancel     form: usuario, password, rfcEmisor, rfcReceptor, total, uuid,
                                  motivo (01-04), folioSustitucion, produccion
  POST /pac/<provider>/status     form: usuario, password, rfcEmisor, rfcReceptor, total, uuid
  POST /pac/<provider>/respond    form: usuario, password, rfcReceptor, uuid, respuesta (Aceptacion|Rechazo)
  POST /pac/<provider>/pending    form: usuario, password, rfcReceptor
  POST /admin/cfdi                JSON {uuid, rfcEmisor, rfcReceptor, total, estado, esCancelable,
                                  estatusCancelacion}: a CFDI the SAT knows
  GET  /admin/log                 JSON list of the PAC operations received
  POST /admin/reset               forget everything
"""
import argparse
import json
import os
import re
import threading
import urllib.parse
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

LOCK = threading.Lock()
STORE = {"cfdi": {}, "pending": {}, "log": []}
STORE_FILE = None


def save():
    if STORE_FILE:
        with open(STORE_FILE, "w", encoding="utf-8") as f:
            json.dump(STORE, f, indent=1)


def find(uuid):
    return STORE["cfdi"].get((uuid or "").strip().upper())


def same_total(a, b):
    try:
        return abs(float(a) - float(b)) < 0.005
    except (TypeError, ValueError):
        return False


def sat_status(re_, rr, tt, uuid):
    """What SAT answers for a printed expression: the stored CFDI when all four values match."""
    c = find(uuid)
    if c is None or c["rfcEmisor"].upper() != (re_ or "").upper() or \
            c["rfcReceptor"].upper() != (rr or "").upper() or not same_total(c["total"], tt):
        return {"CodigoEstatus": "N - 602: Comprobante no encontrado.", "Estado": "No Encontrado",
                "EsCancelable": "", "EstatusCancelacion": ""}
    return {"CodigoEstatus": "S - Comprobante obtenido satisfactoriamente.", "Estado": c["estado"],
            "EsCancelable": c["esCancelable"], "EstatusCancelacion": c["estatusCancelacion"]}


def xml_response(fields):
    body = "".join("<%s>%s</%s>" % (k, escape(str(v)), k) for k, v in fields.items())
    return "<?xml version=\"1.0\" encoding=\"utf-8\"?><Response>%s</Response>" % body


def acuse(op, uuid, rfc, estatus):
    return ("<Acuse Operacion=\"%s\" Fecha=\"%s\" Rfc=\"%s\"><Folios><UUID>%s</UUID>"
            "<EstatusUUID>%s</EstatusUUID></Folios></Acuse>") % (
        op, datetime.now().strftime("%Y-%m-%dT%H:%M:%S"), escape(rfc or ""), escape(uuid or ""), estatus)


class PacError(Exception):
    pass


def pac(provider, op, p):
    user, pwd = p.get("usuario", ""), p.get("password", "")
    STORE["log"].append({"provider": provider, "op": op, "uuid": p.get("uuid", ""),
                         "rfc": p.get("rfcReceptor") or p.get("rfcEmisor", ""),
                         "respuesta": p.get("respuesta", ""), "motivo": p.get("motivo", ""),
                         "produccion": p.get("produccion", ""), "usuario": user})
    if not user or not pwd:
        raise PacError("300 - Usuario o contraseña inválidos")
    if op == "pending":
        rfc = p.get("rfcReceptor", "").upper()
        uuids = [u for u, r in STORE["pending"].items() if r["rfcReceptor"].upper() == rfc]
        items = "".join("<Solicitud><UUID>%s</UUID><RfcEmisor>%s</RfcEmisor><Fecha>%s</Fecha></Solicitud>" % (
            u, escape(STORE["pending"][u]["rfcEmisor"]), STORE["pending"][u]["fecha"]) for u in uuids)
        return "<?xml version=\"1.0\" encoding=\"utf-8\"?><Response><Solicitudes>%s</Solicitudes></Response>" % items
    c = find(p.get("uuid"))
    if op == "status":
        s = sat_status(p.get("rfcEmisor"), p.get("rfcReceptor"), p.get("total"), p.get("uuid"))
        return xml_response({"Estatus": s["Estado"], "CodigoEstatus": s["CodigoEstatus"],
                             "EsCancelable": s["EsCancelable"], "EstatusCancelacion": s["EstatusCancelacion"],
                             "Fecha": datetime.now().isoformat(timespec="seconds"), "PAC": provider})
    if c is None:
        raise PacError("205 - UUID no existe")
    if op == "cancel":
        motivo = p.get("motivo", "")
        if motivo not in ("01", "02", "03", "04"):
            raise PacError("CA301 - Motivo de cancelación inválido")
        if motivo == "01" and not p.get("folioSustitucion"):
            raise PacError("CA302 - El motivo 01 requiere el folio de sustitución")
        if c["rfcEmisor"].upper() != p.get("rfcEmisor", "").upper():
            raise PacError("203 - UUID no corresponde al emisor")
        if c["estado"] == "Cancelado":
            raise PacError("202 - UUID previamente cancelado")
        if c["esCancelable"] == "No cancelable":
            raise PacError("CA303 - El CFDI no es cancelable")
        if c["esCancelable"] == "Cancelable con aceptación":
            c["estatusCancelacion"] = "En proceso"
            STORE["pending"][c["uuid"]] = {"rfcReceptor": c["rfcReceptor"], "rfcEmisor": c["rfcEmisor"],
                                           "fecha": datetime.now().isoformat(timespec="seconds")}
        else:
            c["estado"] = "Cancelado"
            c["estatusCancelacion"] = "Cancelado sin aceptación"
        code = "201"
    elif op == "respond":
        if c["uuid"] not in STORE["pending"] or \
                STORE["pending"][c["uuid"]]["rfcReceptor"].upper() != p.get("rfcReceptor", "").upper():
            raise PacError("1001 - No existe una solicitud de cancelación pendiente para el UUID")
        respuesta = p.get("respuesta", "")
        if respuesta == "Aceptacion":
            c["estado"] = "Cancelado"
            c["estatusCancelacion"] = "Cancelado con aceptación"
        elif respuesta == "Rechazo":
            c["estatusCancelacion"] = "Solicitud rechazada"
        else:
            raise PacError("1002 - Respuesta inválida")
        del STORE["pending"][c["uuid"]]
        code = "1000"
    else:
        raise PacError("Operación desconocida: " + op)
    return xml_response({"Estatus": c["estado"], "CodigoEstatus": code, "EsCancelable": c["esCancelable"],
                         "EstatusCancelacion": c["estatusCancelacion"],
                         "Fecha": datetime.now().isoformat(timespec="seconds"), "PAC": provider,
                         "AcuseXml": acuse(op, c["uuid"], p.get("rfcEmisor") or p.get("rfcReceptor"), code)})


class Handler(BaseHTTPRequestHandler):
    def reply(self, code, text, ctype="text/xml; charset=utf-8"):
        data = text.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        if self.path == "/admin/log":
            with LOCK:
                return self.reply(200, json.dumps(STORE["log"]), "application/json")
        self.reply(404, "not found", "text/plain")

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0)).decode("utf-8")
        path = self.path.split("?")[0]
        with LOCK:
            if path.endswith("/ConsultaCFDIService.svc"):
                m = re.search(r"<[\w:]*expresionImpresa>(?:<!\[CDATA\[)?(.*?)(?:\]\]>)?</[\w:]*expresionImpresa>", body, re.S)
                if not m:
                    return self.reply(500, "<Fault>expresionImpresa requerida</Fault>")
                q = urllib.parse.parse_qs(m.group(1).replace("&amp;", "&").lstrip("?"))
                s = sat_status(*(q.get(k, [""])[0] for k in ("re", "rr", "tt", "id")))
                fields = "".join("<a:%s>%s</a:%s>" % (k, escape(s[k]), k) for k in
                                 ("CodigoEstatus", "EsCancelable", "Estado", "EstatusCancelacion"))
                return self.reply(200, (
                    "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body>"
                    "<ConsultaResponse xmlns=\"http://tempuri.org/\"><ConsultaResult "
                    "xmlns:a=\"http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio\">"
                    "%s</ConsultaResult></ConsultaResponse></s:Body></s:Envelope>") % fields)
            if path == "/admin/cfdi":
                c = json.loads(body)
                c["uuid"] = c["uuid"].strip().upper()
                c.setdefault("estado", "Vigente")
                c.setdefault("esCancelable", "Cancelable sin aceptación")
                c.setdefault("estatusCancelacion", "")
                STORE["cfdi"][c["uuid"]] = c
                save()
                return self.reply(200, "{}", "application/json")
            if path == "/admin/reset":
                STORE.update({"cfdi": {}, "pending": {}, "log": []})
                save()
                return self.reply(200, "{}", "application/json")
            m = re.match(r"^/pac/(\w+)/(\w+)$", path)
            if m:
                p = {k: v[0] for k, v in urllib.parse.parse_qs(body, keep_blank_values=True).items()}
                try:
                    text = pac(m.group(1), m.group(2), p)
                    save()
                    return self.reply(200, text)
                except PacError as e:
                    save()
                    return self.reply(200, xml_response({"Error": str(e)}))
        self.reply(404, "not found", "text/plain")

    def log_message(self, fmt, *args):
        pass


def main():
    global STORE_FILE
    ap = argparse.ArgumentParser()
    ap.add_argument("--port", type=int, default=18080)
    ap.add_argument("--data", default=None)
    a = ap.parse_args()
    if a.data:
        os.makedirs(a.data, exist_ok=True)
        STORE_FILE = os.path.join(a.data, "satpac.json")
        if os.path.exists(STORE_FILE):
            with open(STORE_FILE, encoding="utf-8") as f:
                STORE.update(json.load(f))
    ThreadingHTTPServer(("127.0.0.1", a.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
