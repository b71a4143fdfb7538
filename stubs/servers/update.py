#!/usr/bin/env python3
"""Stands in for the update server of 020_VelmeTix (the updateURL of its bin/app.ini).

Every request needs the basic-authentication login it is given (U1/P1 of app.ini).
POST / (or /index.php) with action=version answers the server's version number; GET /listUpdate.cfg
and /listAll.cfg list the one update zip it is given, and GET /<zip name> serves that zip.

    python3 stubs/servers/update.py --port 8020 --version 2 --zip update.zip --user U --password P
"""
import argparse, base64, os
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import parse_qs

args = argparse.ArgumentParser()
args.add_argument("--port", type=int, required=True)
args.add_argument("--version", required=True)
args.add_argument("--zip", required=True)
args.add_argument("--user", required=True)
args.add_argument("--password", required=True)
args = args.parse_args()
login = "Basic " + base64.b64encode(f"{args.user}:{args.password}".encode()).decode()
zip_name = os.path.basename(args.zip)


class Handler(BaseHTTPRequestHandler):
    def answer(self, body):
        self.send_response(200)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def allowed(self):
        if self.headers.get("Authorization") == login:
            return True
        self.send_response(401)
        self.send_header("WWW-Authenticate", 'Basic realm="update"')
        self.send_header("Content-Length", "0")
        self.end_headers()
        return False

    def do_POST(self):
        form = parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0))).decode())
        if self.allowed():
            if form.get("action") == ["version"]:
                self.answer(args.version.encode())
            else:
                self.send_error(400, "Unknown action")

    def do_GET(self):
        if not self.allowed():
            return
        name = self.path.lstrip("/")
        if name in ("listUpdate.cfg", "listAll.cfg"):
            self.answer(f"{zip_name}\n".encode())
        elif name == zip_name:
            with open(args.zip, "rb") as f:
                self.answer(f.read())
        else:
            self.send_error(404)


HTTPServer(("127.0.0.1", args.port), Handler).serve_forever()
