#!/usr/bin/env python3
"""Stand-in for MonitorSUGEF's backend (EndPointRoot): the request API (CIC and CICOC requests,
handed out one at a time to the monitor's workers), the batches ("masivo") with their users, the
billing, and the report API (/api/report/ProcessReport reads a report's HTML, SaveReport stores
it, ConvertHTML2PDF prints HTML to PDF with headless Chromium). Everything is kept in memory.

    python3 backend.py --port 8445 --usuario ana:clave:2:ana@example.com --cliente 1001:7

Requests are created with POST /api/request/cic or /api/request/cicoc (JSON of the request's
fields plus CustomerId) and read back with GET /api/request/<cic|cicoc>/<id>; stored reports are
read with GET /api/report/<requestId>.
"""
import argparse, base64, json, os, re, subprocess, tempfile, threading, uuid
from datetime import datetime
from html.parser import HTMLParser
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

args = None
usuarios = {}
clientes = {}
solicitudes = {}
lotes = {}
reportes = {}
facturacion = []
lock = threading.Lock()
NOMBRES_ESTADO = {1: "Creado", 4: "En Proceso", 5: "Finalizado"}


def ahora():
    return datetime.now().strftime("%Y-%m-%dT%H:%M:%S")


class LectorReporte(HTMLParser):
    """Reads a report of the portals: the cells repIdentificacion, repNombre, repFecha and the rows of class operacion."""

    def __init__(self):
        super().__init__()
        self.campos, self.operaciones, self.actual, self.fila = {}, [], None, None

    def handle_starttag(self, tag, attrs):
        atributos = dict(attrs)
        if atributos.get("id") in ("repIdentificacion", "repNombre", "repFecha"):
            self.actual = atributos["id"]
            self.campos[self.actual] = ""
        elif tag == "tr" and atributos.get("class") == "operacion":
            self.fila = []
        elif tag == "td" and self.fila is not None:
            self.fila.append("")

    def handle_endtag(self, tag):
        if tag == "td" and self.actual:
            self.actual = None
        elif tag == "tr" and self.fila is not None:
            entidad, tipo, moneda, saldo, atraso = (c.strip() for c in self.fila[:5])
            self.operaciones.append({"Entidad": entidad, "TipoOperacion": tipo, "Moneda": moneda, "Saldo": float(saldo), "DiasAtraso": int(atraso)})
            self.fila = None

    def handle_data(self, data):
        if self.actual:
            self.campos[self.actual] += data
        elif self.fila is not None and self.fila:
            self.fila[-1] += data


def estado_lote(lote_id):
    estados = {}
    for s in solicitudes.values():
        if s.get("LoteID") == lote_id:
            estados[s["Status"]] = estados.get(s["Status"], 0) + 1
    return estados


class Handler(BaseHTTPRequestHandler):
    def log_message(self, *a):
        pass

    def reply(self, value, status=200):
        data = json.dumps(value).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def body(self):
        length = int(self.headers.get("Content-Length") or 0)
        return json.loads(self.rfile.read(length) or b"null")

    def do_GET(self):
        self.route("GET")

    def do_POST(self):
        self.route("POST")

    def do_PUT(self):
        self.route("PUT")

    def route(self, method):
        url = urlparse(self.path)
        q = {k: v[0] for k, v in parse_qs(url.query).items()}
        partes = url.path.strip("/").split("/")
        datos = self.body() if method in ("POST", "PUT") else None
        with lock:
            resultado = self.api(method, partes, q, datos)
        if resultado is KeyError:
            return self.reply({"Mensaje": "no encontrado"}, 404)
        self.reply(resultado)

    def api(self, method, p, q, datos):
        if p[:2] == ["api", "masivo"]:
            return self.masivo(method, p[2:], q, datos)
        if p[:2] == ["api", "request"]:
            return self.solicitudes(method, p[2:], q, datos)
        if p[:2] == ["api", "report"]:
            return self.report(method, p[2:], datos)
        if p[:2] == ["api", "clientes"] and len(p) == 3:
            return clientes.get(p[2], KeyError)
        if p == ["api", "facturacion"] and method == "POST":
            facturacion.append(dict(datos, Fecha=ahora()))
            return {"Ok": True}
        return KeyError

    def masivo(self, method, p, q, datos):
        if p == ["login"]:
            u = usuarios.get(datos.get("Usuario"))
            return None if u is None or u["Password"] != datos.get("Password") else {k: u[k] for k in ("Usuario", "Rol", "CorreoElectronico")}
        if p == ["lotes", "nombre"]:
            return sum(1 for l in lotes.values() if l["CustomerId"] == int(q["customerId"]) and l["Identificator"] == q.get("nombre") and l["CorreoElectronico"] == q.get("correo"))
        if p == ["lotes"]:
            return [{k: l[k] for k in ("LoteID", "Identificator", "Fecha", "UltimaAccion")} for l in sorted(lotes.values(), key=lambda l: l["Fecha"])
                    if l["CustomerId"] == int(q["customerId"]) and q["desde"] <= l["Fecha"] <= q["hasta"] and q.get("usuario", "") in ("", l["Usuario"])]
        if len(p) >= 2 and p[0] == "lotes" and p[1] in lotes:
            lote = lotes[p[1]]
            estados = estado_lote(p[1])
            if p[2:] == ["estados"]:
                return [{"Estado": e, "Cantidad": c} for e, c in sorted(estados.items())]
            if p[2:] == []:
                pendientes = estados.get(1, 0) + estados.get(4, 0)
                estado = "Creado" if set(estados) <= {1} else ("En Proceso" if pendientes else "Finalizado")
                segundos = int((datetime.fromisoformat(lote["UltimaAccion"]) - datetime.fromisoformat(lote["Fecha"])).total_seconds())
                return {"Identificador": lote["Identificator"], "Estado": estado, "Fecha": lote["Fecha"].replace("T", " "),
                        "Duracion": f"{segundos} segundos", "Cantidad": sum(estados.values())}
        if len(p) == 3 and p[0] == "lotes" and p[2] == "chunks" and method == "POST":
            return self.chunk(p[1], datos)
        return KeyError

    def chunk(self, lote_id, datos):
        if lote_id not in lotes:
            lotes[lote_id] = {"LoteID": lote_id, "Identificator": datos["NombreLote"], "Usuario": datos["Usuario"], "CorreoElectronico": datos["CorreoElectronico"],
                              "CustomerId": datos["CustomerId"], "Fecha": ahora(), "UltimaAccion": ahora()}
        for r in datos["Requests"]:
            rid = str(uuid.uuid4())
            solicitudes[rid] = {"RequestID": rid, "Tipo": "CIC", "CustomerId": datos["CustomerId"], "LoteID": lote_id, "Lote": datos["NombreLote"],
                                "Status": 1, "Processing": 0, "Resultado": None, **r}
        return {"Insertados": len(datos["Requests"])}

    def solicitudes(self, method, p, q, datos):
        if p == ["next"] and method == "POST":
            # The least tried first, then the oldest, so a request that is being retried does not hold up new ones.
            s = min((s for s in solicitudes.values() if s["CustomerId"] == int(q["customerId"]) and s["Status"] == 1), key=lambda s: s["Processing"], default=None)
            if s is None:
                return None
            s["Status"], s["Processing"] = 4, s["Processing"] + 1
            if s.get("LoteID") in lotes:
                lotes[s["LoteID"]]["UltimaAccion"] = ahora()
            return {"RequestID": s["RequestID"], "Tipo": s["Tipo"]}
        if len(p) == 1 and p[0] in ("cic", "cicoc") and method == "POST":
            rid = str(uuid.uuid4())
            solicitudes[rid] = dict({"Status": 1, "Processing": 0}, **datos, RequestID=rid, Tipo=p[0].upper())
            return {"RequestID": rid}
        if len(p) >= 2 and p[0] in ("cic", "cicoc") and p[1] in solicitudes:
            s = solicitudes[p[1]]
            if p[2:] == ["resend"]:
                s["Reenviada"] = datos.get("Mensaje")
                return {"Ok": True}
            if method == "PUT":
                s.update({k: v for k, v in datos.items() if k != "RequestID"})
                if s.get("LoteID") in lotes:
                    lotes[s["LoteID"]]["UltimaAccion"] = ahora()
                return {"Ok": True}
            return s
        return KeyError

    def report(self, method, p, datos):
        if p == ["ProcessReport"]:
            lector = LectorReporte()
            lector.feed(datos.get("Html") or "")
            if "repIdentificacion" not in lector.campos:
                return KeyError
            return {"Ok": True, "Mensaje": "", "Data": {"RequestId": datos.get("RequestId"), "Identificacion": lector.campos["repIdentificacion"].strip(),
                                                       "Nombre": lector.campos.get("repNombre", "").strip(), "FechaReporte": lector.campos.get("repFecha", "").strip(),
                                                       "Operaciones": lector.operaciones}}
        if p == ["SaveReport"]:
            reportes[datos.get("RequestId")] = datos
            return {"Ok": True}
        if p == ["ConvertHTML2PDF"]:
            carpeta = tempfile.mkdtemp(prefix="html2pdf-")
            pagina, pdf = os.path.join(carpeta, "pagina.html"), os.path.join(carpeta, "pagina.pdf")
            with open(pagina, "w", encoding="utf-8") as f:
                f.write(datos["Value"])
            subprocess.run([args.chromium, "--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking", "--disable-component-update",
                            "--disable-sync", "--no-first-run", "--user-data-dir=" + os.path.join(carpeta, "perfil"), "--print-to-pdf=" + pdf, "file://" + pagina],
                           capture_output=True, timeout=120)
            with open(pdf, "rb") as f:
                return base64.b64encode(f.read()).decode()
        if len(p) == 1 and method == "GET":
            return reportes.get(p[0], KeyError)
        return KeyError


def main():
    global args
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--usuario", action="append", default=[], help="usuario:clave:rol:correo of a batch user")
    parser.add_argument("--cliente", action="append", default=[], help="customerId:internalId")
    parser.add_argument("--chromium", default="chromium")
    args = parser.parse_args()
    for u in args.usuario:
        nombre, clave, rol, correo = u.split(":", 3)
        usuarios[nombre] = {"Usuario": nombre, "Password": clave, "Rol": int(rol), "CorreoElectronico": correo}
    for c in args.cliente:
        externo, interno = c.split(":")
        clientes[externo] = int(interno)
    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
