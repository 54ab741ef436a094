#!/usr/bin/env python3
"""Stand-in for the vendor's licence server (the API that appSetting urlApiQUAVAVAN names).

It ALWAYS refuses: every request, whatever its path, method or headers, gets 403 with a JSON
error in the API's reply envelope. It knows no licence, serial or key and makes none, so licence
activation, the SWL lookup and the database-update download all end at its refusal.

    python3 licencia_servidor.py [port]      (default: $SAMM_LIC_PORT or 18082; 127.0.0.1 only)
"""
import json
import os
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

RESPUESTA = json.dumps({"respuesta": "fallido", "codigo": "403",
                        "descripcion": "Licencia no valida", "id": 0}).encode()


class Rechazo(BaseHTTPRequestHandler):
    def _rechazar(self):
        largo = int(self.headers.get("Content-Length") or 0)
        if largo:
            self.rfile.read(largo)
        self.send_response(403)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(RESPUESTA)))
        self.end_headers()
        if self.command != "HEAD":
            self.wfile.write(RESPUESTA)

    do_GET = do_POST = do_PUT = do_PATCH = do_DELETE = do_HEAD = _rechazar

    def log_message(self, formato, *args):
        sys.stderr.write("licencia-servidor: %s %s -> 403\n" % (self.command, self.path))


if __name__ == "__main__":
    puerto = int(sys.argv[1] if len(sys.argv) > 1 else os.environ.get("SAMM_LIC_PORT", "18082"))
    ThreadingHTTPServer(("127.0.0.1", puerto), Rechazo).serve_forever()
