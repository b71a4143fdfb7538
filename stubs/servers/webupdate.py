#!/usr/bin/env python3
"""Stands in for the web update server of 026_SYTAREXUI's sytarexWebUpdate (the XMLUpdateURL the
host passes it).

GET /update.xml answers the update description: the product, its newest version, the download URL
(GET /<file name>, the file it is given) and one release with its notes, and with --resource the
resource name and version that sytarexWebResourceUpdate reads; GET /<file name> serves that file.

    python3 stubs/servers/webupdate.py --port 8027 --product "My Product" --version 2.1.0.0 --file Setup.exe --note "New charts"
"""
import argparse, os
from http.server import BaseHTTPRequestHandler, HTTPServer
from xml.sax.saxutils import quoteattr, escape

args = argparse.ArgumentParser()
args.add_argument("--port", type=int, required=True)
args.add_argument("--product", required=True)
args.add_argument("--version", required=True)
args.add_argument("--file", required=True)
args.add_argument("--note", action="append", default=[])
args.add_argument("--resource", help="resource name, for sytarexWebResourceUpdate")
args.add_argument("--resource-version", default="0")
args = args.parse_args()
file_name = os.path.basename(args.file)


class Handler(BaseHTTPRequestHandler):
    def log_message(self, format, *args):
        pass

    def answer(self, body, kind):
        self.send_response(200)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        if self.command != "HEAD":
            self.wfile.write(body)

    def do_GET(self):
        if self.path == "/update.xml":
            url = f"http://127.0.0.1:{args.port}/{file_name}"
            notes = "".join(f"<Feature>{escape(note)}</Feature>" for note in args.note)
            resource = f" ResourceName={quoteattr(args.resource)} ResourceVersion={quoteattr(args.resource_version)}" if args.resource else ""
            xml = (f"<Update ProductName={quoteattr(args.product)} ProductVersion={quoteattr(args.version)} URL={quoteattr(url)}{resource}>"
                   f"<Release Version={quoteattr(args.version)}>{notes}</Release></Update>")
            return self.answer(xml.encode(), "text/xml")
        if self.path == "/" + file_name:
            with open(args.file, "rb") as f:
                return self.answer(f.read(), "application/octet-stream")
        self.send_error(404)

    do_HEAD = do_GET


HTTPServer(("127.0.0.1", args.port), Handler).serve_forever()
