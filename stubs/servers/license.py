#!/usr/bin/env python3
"""Stand-in for the PeldeNor licence server (RegisterProduct2.php), which activates product keys.

It answers every activation request with a refusal: no key is ever registered here. The tools
reach it through their setting LicenseServerUrl (default: the real server's address).
Usage: license.py --port N   (listens on 127.0.0.1)
"""
import argparse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        body = b"Registration-Failed: the license key is not valid for this product."
        self.send_response(200)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    parser = argparse.ArgumentParser()
    parser.add_argument("--port", type=int, required=True)
    ThreadingHTTPServer(("127.0.0.1", parser.parse_args().port), Handler).serve_forever()
