#!/usr/bin/env python3
"""Stands in for the company-information API that 008_QuavaLix's CompanyByTax calls.

POST /api/comp with basic authentication and the JSON body {"taxno": "<code>"} answers
{"isSuccess": true, "data": {"name", "address", "phone", "email"}} for a company of the file
it is given ({"<tax code>": {"name": ..., "address": ..., "phone": ..., "email": ...}, ...}).
A wrong login is refused (401), an unknown tax code is not found (404).

    python3 stubs/servers/company.py --port 8008 --companies companies.json --user U --password P
"""
import argparse, base64, json
from http.server import BaseHTTPRequestHandler, HTTPServer

args = argparse.ArgumentParser()
args.add_argument("--port", type=int, required=True)
args.add_argument("--companies", required=True)
args.add_argument("--user", required=True)
args.add_argument("--password", required=True)
args = args.parse_args()
with open(args.companies, encoding="utf-8") as f:
    companies = json.load(f)
login = "Basic " + base64.b64encode(f"{args.user}:{args.password}".encode()).decode()


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if self.path.rstrip("/") != "/api/comp":
            return self.send_error(404)
        if self.headers.get("Authorization") != login:
            return self.send_error(401, "Login refused")
        company = companies.get(json.loads(body or b"{}").get("taxno"))
        if company is None:
            return self.send_error(404, "Company not found")
        reply = json.dumps({"isSuccess": True, "data": company}).encode()
        self.send_response(200)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(reply)))
        self.end_headers()
        self.wfile.write(reply)


HTTPServer(("127.0.0.1", args.port), Handler).serve_forever()
