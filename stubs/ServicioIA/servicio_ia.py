#!/usr/bin/env python3
"""Stand-in for the AI service that classifies cases (the messages API that appSetting urlApiIA
names; samcore.AI.ClasificadorCasoAI calls it with the prompt of plantillas/agents/triage1.xml).

It answers each POST with a classification made from the request it gets: the priority from the
words of the <mensaje>, the first user listed in <usuarios> (or the one the message names), and a
reasoning that quotes the words found. It needs a non-empty x-api-key header.

    python3 servicio_ia.py [port]      (default: $SAMM_IA_PORT or 18084; 127.0.0.1 only)
"""
import json
import os
import re
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

PALABRAS = {"Alta": ["urgente", "emergencia", "detenid", "atrapad", "no funciona", "caíd", "incendio"],
            "Media": ["falla", "error", "ruido", "lento", "intermitente"]}
ORIENTACION = {"Alta": "Atender de inmediato: enviar al técnico y confirmar con quien reporta.",
               "Media": "Programar la visita en el día y revisar el historial del equipo.",
               "Baja": "Programar en la agenda ordinaria."}


def clasificar(texto):
    mensaje = (re.search(r"<mensaje>(.*?)</mensaje>", texto, re.S) or re.search(r"(.*)", texto, re.S)).group(1)
    usuarios = [l.split("|") for l in (re.search(r"<usuarios>(.*?)</usuarios>", texto, re.S) or re.search("()", "")).group(1).strip().splitlines() if "|" in l]
    bajo = mensaje.lower()
    prioridad, halladas = "Baja", []
    for nivel in ("Alta", "Media"):
        halladas = [p for p in PALABRAS[nivel] if p in bajo]
        if halladas:
            prioridad = nivel
            break
    elegido = next((u for u in usuarios if u[1].lower() in bajo), usuarios[0] if usuarios else ["0", "", ""])
    return {"respuesta": "Caso clasificado con prioridad %s." % prioridad.lower(),
            "prioridad": prioridad,
            "razonamiento": ("Palabras del mensaje: " + ", ".join(halladas)) if halladas else "El mensaje no indica urgencia ni falla.",
            "idAsignado": int(elegido[0]), "usuarioAsignado": elegido[1], "orientacion": ORIENTACION[prioridad]}


class Servicio(BaseHTTPRequestHandler):
    def do_POST(self):
        pedido = json.loads(self.rfile.read(int(self.headers.get("Content-Length") or 0)) or b"{}")
        if not self.headers.get("x-api-key"):
            estado, cuerpo = 401, {"type": "error", "error": {"type": "authentication_error", "message": "x-api-key"}}
        else:
            texto = "".join(m["content"] if isinstance(m["content"], str) else "" for m in pedido.get("messages", []) if m.get("role") == "user")
            estado, cuerpo = 200, {"type": "message", "role": "assistant", "model": pedido.get("model"), "stop_reason": "end_turn",
                                   "content": [{"type": "text", "text": json.dumps(clasificar(texto), ensure_ascii=False)}]}
        datos = json.dumps(cuerpo, ensure_ascii=False).encode()
        self.send_response(estado)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(datos)))
        self.end_headers()
        self.wfile.write(datos)

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    puerto = int(sys.argv[1]) if len(sys.argv) > 1 else int(os.environ.get("SAMM_IA_PORT", "18084"))
    ThreadingHTTPServer(("127.0.0.1", puerto), Servicio).serve_forever()
