#!/usr/bin/env python3
"""Stands in for the error-report telemetry service of 026_SYTAREXUI (ErrorMessage's PangeaWebApi,
the registry setting PangeaWebApiUri of the host's sytarexRegistry.AppSetting).

POST /ErrorReports with a JSON error report stores it as <UUID>.json in the folder it is given and
answers 201 with the report; GET /ErrorReports answers {"value": [the stored reports]}.

    python3 stubs/servers/telemetry.py --port 8026 --dir /tmp/error-reports
"""
import argparse, json, os, re
from http.server import BaseHTTPRequestHandler, HTTPServer

args = argparse.ArgumentParser()
args.add_argument("--port", type=int, required=True)
args.add_argument("--dir", required=True)
args = args.parse_args()
os.makedirs(args.dir, exist_ok=True)


class Handler(BaseHTTPRequestHandler):
    def log_message(self, format, *args):
        pass

    def answer(self, status, value):
        body = json.dumps(value).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_POST(self):
        if self.path.rstrip("/") != "/ErrorReports":
            return self.send_error(404)
        try:
            report = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0))))
        except ValueError:
            return self.send_error(400)
        name = re.sub(r"[^A-Za-z0-9-]", "", str(report.get("UUID", ""))) or str(len(os.listdir(args.dir)) + 1)
        with open(os.path.join(args.dir, name + ".json"), "w", encoding="utf-8") as f:
            json.dump(report, f, indent=1)
        self.answer(201, report)

    def do_GET(self):
        if self.path.rstrip("/") != "/ErrorReports":
            return self.send_error(404)
        reports = []
        for name in sorted(os.listdir(args.dir)):
            with open(os.path.join(args.dir, name), encoding="utf-8") as f:
                reports.append(json.load(f))
        self.answer(200, {"value": reports})


HTTPServer(("127.0.0.1", args.port), Handler).serve_forever()
