#!/usr/bin/env python3
"""Stand-in for the BCCR digital-signature sign-in (FVA page at oauth2.bccr.fi.cr) and the GAUDI
agent that confirms its codes (a plain stand-in: no certificate or PIN is checked).

The sign-in page asks for the identification, then shows a 3-character code (.fvaCodigo) and
waits until the code is confirmed (POST /gaudi/confirmar, as MonitorSUGEF's integrated GAUDI mode
does); then it returns to the portal with a ticket that the portal checks at /ticket/<id>.
Portals also open signature requests (POST /solicitudes) whose code is confirmed the same way.

    python3 bccr.py --port 8444
"""
import argparse, html, json, random, string, threading, uuid
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

solicitudes = {}
lock = threading.Lock()

LOGIN = """<!DOCTYPE html><html><head><meta charset="utf-8"><title>Inicio de Sesión</title></head><body>
<h1>Servidor de Autorización</h1><h2>Inicio de Sesión con firma digital</h2>
<form method="post" action="/login"><input type="hidden" name="retorno" value="{retorno}">
<p><label><input type="radio" name="tipo" id="Nacional" value="Nacional" checked> Nacional</label>
<label><input type="radio" name="tipo" id="Extranjero" value="Extranjero"> Extranjero</label></p>
<p><input type="text" name="identificacion" aria-label="Entrada de texto para digitar su número de identificación"></p>
<button type="submit" id="BotonDeAutenticar" class="fvaBoton" aria-label="Botón para autenticarse">Autenticar</button>
</form></body></html>"""

CODIGO = """<!DOCTYPE html><html><head><meta charset="utf-8"><title>Inicio de Sesión</title></head><body>
<h1>Servidor de Autorización</h1><p>Confirme en su dispositivo de firma el código:</p>
<div class="fvaCodigo">{spans}</div>
<script>setInterval(function () {{ fetch('/estado?id={id}').then(r => r.json()).then(e => {{ if (e.confirmada) location = e.retorno; }}); }}, 700);</script>
</body></html>"""


def nueva_solicitud(identificacion, retorno):
    with lock:
        codigo = "".join(random.choice(string.ascii_uppercase + string.digits) for _ in range(3))
        while any(s["codigo"] == codigo and not s["confirmada"] for s in solicitudes.values()):
            codigo = "".join(random.choice(string.ascii_uppercase + string.digits) for _ in range(3))
        sid = uuid.uuid4().hex
        solicitudes[sid] = {"codigo": codigo, "identificacion": identificacion, "retorno": retorno, "confirmada": False}
        return sid, codigo


class Handler(BaseHTTPRequestHandler):
    def log_message(self, *args):
        pass

    def send(self, status, body, content_type="text/html; charset=utf-8"):
        data = body.encode("utf-8") if isinstance(body, str) else body
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def json(self, status, value):
        self.send(status, json.dumps(value), "application/json")

    def form(self):
        length = int(self.headers.get("Content-Length") or 0)
        raw = self.rfile.read(length).decode("utf-8")
        if self.headers.get("Content-Type", "").startswith("application/json"):
            return json.loads(raw or "{}")
        return {k: v[0] for k, v in parse_qs(raw).items()}

    def do_GET(self):
        url = urlparse(self.path)
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        if url.path == "/login":
            self.send(200, LOGIN.format(retorno=html.escape(query.get("retorno", ""))))
        elif url.path == "/estado":
            s = solicitudes.get(query.get("id", ""))
            if s is None:
                return self.json(404, {})
            sep = "&" if "?" in s["retorno"] else "?"
            self.json(200, {"confirmada": s["confirmada"], "retorno": s["retorno"] + sep + "ticket=" + query["id"]})
        elif url.path.startswith("/ticket/"):
            s = solicitudes.get(url.path[len("/ticket/"):])
            if s is None or not s["confirmada"]:
                return self.json(404, {})
            self.json(200, {"identificacion": s["identificacion"]})
        else:
            self.send(404, "no encontrado")

    def do_POST(self):
        url = urlparse(self.path)
        data = self.form()
        if url.path == "/login":
            identificacion = "".join(c for c in data.get("identificacion", "") if c.isdigit())
            if not identificacion:
                return self.send(200, LOGIN.format(retorno=html.escape(data.get("retorno", ""))))
            sid, codigo = nueva_solicitud(identificacion, data.get("retorno", ""))
            self.send(200, CODIGO.format(id=sid, spans="".join(f"<span>{c}</span>" for c in codigo)))
        elif url.path == "/solicitudes":
            sid, codigo = nueva_solicitud(data.get("identificacion", ""), "")
            self.json(200, {"id": sid, "codigo": codigo})
        elif url.path == "/gaudi/confirmar":
            with lock:
                pendiente = next((s for s in solicitudes.values() if s["codigo"] == data.get("codigo") and not s["confirmada"]), None)
                if pendiente is not None:
                    pendiente["confirmada"] = True
            self.json(200 if pendiente else 404, {"Ok": pendiente is not None})
        else:
            self.send(404, "no encontrado")


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, required=True)
    args = parser.parse_args()
    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
