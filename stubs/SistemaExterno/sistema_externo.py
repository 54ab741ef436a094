#!/usr/bin/env python3
# Stand-in for the outside ERP and scheduling systems that the synchronisation engine
# (Controllers.Clientes.Sincronizacion.SistemaIntegrar) sends to: those systems can't be had here.
# It listens on 127.0.0.1 and answers from what it receives:
#   POST <any path> with a JSON object or array: 200 {"state": true, "codigo": 0, "datos": ...}, the
#        object (or each object of the array) echoed with a new "id"; a body that is not JSON: 400
#        {"state": false, "message": ...}. The first part of the path picks the shape that each
#        connector reads, with the echoed records as an array:
#        /siesa/...    {"codigo": 0, "detalle": {"Table": [...]}}
#        /taltavel/... {"state": true, "message": "recibido", "data": [...]}
#   GET  /recibidos: what it received so far (method, path, user of the Basic credentials, body).
#   GET  <other path>: 200 {"state": true, "codigo": 0, "path": ..., "datos": []}.
# Usage: python3 sistema_externo.py PORT
import base64
import json
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

recibidos = []
ultimo_id = [0]


def nuevo_id():
    ultimo_id[0] += 1
    return ultimo_id[0]


class Manejador(BaseHTTPRequestHandler):
    def responder(self, codigo, cuerpo):
        datos = json.dumps(cuerpo).encode("utf-8")
        self.send_response(codigo)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(datos)))
        self.end_headers()
        self.wfile.write(datos)

    def usuario(self):
        aut = self.headers.get("Authorization", "")
        if aut.startswith("Basic "):
            return base64.b64decode(aut[6:]).decode("utf-8", "replace").split(":", 1)[0]
        return ""

    def do_GET(self):
        if self.path == "/recibidos":
            self.responder(200, recibidos)
            return
        recibidos.append({"metodo": "GET", "path": self.path, "usuario": self.usuario(), "cuerpo": None})
        self.responder(200, {"state": True, "codigo": 0, "path": self.path, "datos": []})

    def do_POST(self):
        texto = self.rfile.read(int(self.headers.get("Content-Length", 0) or 0)).decode("utf-8", "replace")
        try:
            cuerpo = json.loads(texto)
        except ValueError as ex:
            recibidos.append({"metodo": "POST", "path": self.path, "usuario": self.usuario(), "cuerpo": texto})
            self.responder(400, {"state": False, "message": "JSON no valido: %s" % ex})
            return
        recibidos.append({"metodo": "POST", "path": self.path, "usuario": self.usuario(), "cuerpo": cuerpo})
        if isinstance(cuerpo, list):
            datos = [dict(x, id=nuevo_id()) if isinstance(x, dict) else x for x in cuerpo]
        elif isinstance(cuerpo, dict):
            datos = dict(cuerpo, id=nuevo_id())
        else:
            datos = cuerpo
        registros = datos if isinstance(datos, list) else [datos]
        conector = self.path.lstrip("/").split("/")[0].lower()
        if conector == "siesa":
            self.responder(200, {"codigo": 0, "detalle": {"Table": registros}})
        elif conector == "taltavel":
            self.responder(200, {"state": True, "message": "recibido", "data": registros})
        else:
            self.responder(200, {"state": True, "codigo": 0, "message": "recibido", "datos": datos})

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Manejador).serve_forever()
