#!/usr/bin/env python3
"""Stand-in for the PeldeNor update server, which tells the latest version.

Every request is answered "<version>|<release date>" with the values given on the command line.
The PDF tools reach it through their setting UpdateUrl (the code names no address of its own).
Usage: updates.py --port N [--version 9.9.0.0] [--date 2026-12-01]   (listens on 127.0.0.1)
"""
import argparse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

parser = argparse.ArgumentParser()
parser.add_argument("--port", type=int, required=True)
parser.add_argument("--version", default="9.9.0.0")
parser.add_argument("--date", default="2026-12-01")
args = parser.parse_args()


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        body = f"{args.version}|{args.date}".encode()
        self.send_response(200)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()
