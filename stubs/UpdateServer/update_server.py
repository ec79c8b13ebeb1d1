#!/usr/bin/env python3
"""Stand-in for the maker's update web server, which the program asks under Info > Update suchen.

The program reads the version file from My.Resources.WebVersionPath
(http://www.vendor.example/selmevo/version.txt); point that host at this machine with the line
"127.0.0.1 www.vendor.example" in /etc/hosts. This server answers on port 80 (needs root) with:

  /selmevo/version.txt   the version file, its lines ended by CR LF, as frmDataexport.MakeUpdate reads it:
                           V 5.1.0                  the version (the program drops the first two characters)
                           <text>                   shown with the offer (--text)
                           http://<host>/selmevo/update.zip     the zip of the update
  /selmevo/update.zip    the zip given with --zip, or a zip of the folder given with --files

usage: update_server.py --version "V 5.1.0" (--files DIR | --zip FILE) [--text TEXT] [--port 80]
Prints "ready" once it listens, then serves until it is stopped.
"""
import argparse
import io
import os
import zipfile
from http.server import BaseHTTPRequestHandler, HTTPServer

p = argparse.ArgumentParser()
p.add_argument("--version", required=True)
p.add_argument("--text", default="")
p.add_argument("--files")
p.add_argument("--zip")
p.add_argument("--port", type=int, default=80)
a = p.parse_args()

if a.zip:
    with open(a.zip, "rb") as f:
        ZIP = f.read()
else:
    buf = io.BytesIO()
    with zipfile.ZipFile(buf, "w", zipfile.ZIP_DEFLATED) as z:
        for root, dirs, files in os.walk(a.files):
            for name in files:
                full = os.path.join(root, name)
                z.write(full, os.path.relpath(full, a.files))
    ZIP = buf.getvalue()


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        if self.path == "/selmevo/version.txt":
            host = self.headers.get("Host", "www.vendor.example")
            lines = [a.version, a.text, "http://%s/selmevo/update.zip" % host]
            self.answer("\r\n".join(lines).encode("utf-8"), "text/plain")
        elif self.path == "/selmevo/update.zip":
            self.answer(ZIP, "application/zip")
        else:
            self.send_error(404)

    def answer(self, body, ctype):
        self.send_response(200)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


server = HTTPServer(("127.0.0.1", a.port), Handler)
print("ready", flush=True)
server.serve_forever()
