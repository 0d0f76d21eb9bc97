#!/usr/bin/env python3
# Stand-in for the licence server that SELVINIA.Licensing.LicenseServerClient calls over HTTPS
# (POST /api/Installatie/New and /api/Installatie/Refresh). It ALWAYS refuses: no installation is
# registered and no key is ever issued or refreshed.
#
# Usage: python3 server.py [port]   (port 0 or none: any free port)
# At start it makes a self-signed certificate for 127.0.0.1 with openssl, listens on 127.0.0.1 only
# and prints one line "<port> <SHA-1 thumbprint of the certificate>", then serves until killed.
# The client is pointed at it through ZALRADEX_KLS_URI=127.0.0.1:<port>.
import hashlib
import json
import os
import shutil
import ssl
import subprocess
import sys
import tempfile
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        try:
            request = json.loads(body or b"null")
        except ValueError:
            request = None
        if not isinstance(request, dict):
            self.reply(400, "Ongeldig verzoek.")
        elif self.path == "/api/Installatie/New":
            if not request.get("LicentieCode") or not request.get("Pincode"):
                self.reply(400, "Vul de licentiecode en de pincode in.")
            else:
                self.reply(400, "De combinatie van licentiecode %s en pincode is niet bekend. Neem contact op met support."
                           % request["LicentieCode"])
        elif self.path == "/api/Installatie/Refresh":
            self.reply(400, "De verversingssleutel is niet bekend of ingetrokken.")
        else:
            self.reply(404, "Niet gevonden.")

    def reply(self, status, text):
        data = text.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, format, *args):
        pass


def serve(handler):
    # Also started this way by the other HTTPS stand-ins (stubs/InvoicePortal).
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 0
    folder = tempfile.mkdtemp(prefix="licenseserver-")
    cert, key = os.path.join(folder, "cert.pem"), os.path.join(folder, "key.pem")
    subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "2",
                    "-subj", "/CN=127.0.0.1", "-addext", "subjectAltName=IP:127.0.0.1",
                    "-keyout", key, "-out", cert], check=True, capture_output=True)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(cert, key)
    server = ThreadingHTTPServer(("127.0.0.1", port), handler)
    server.socket = context.wrap_socket(server.socket, server_side=True)
    with open(cert) as f:
        thumbprint = hashlib.sha1(ssl.PEM_cert_to_DER_cert(f.read())).hexdigest().upper()
    shutil.rmtree(folder)
    print(server.server_address[1], thumbprint, flush=True)
    server.serve_forever()


if __name__ == "__main__":
    serve(Handler)
