#!/bin/bash
# Builds and starts the API under Mono's ASP.NET host (xsp4) on 127.0.0.1:$SAMM_PORT, with the
# database (scripts/db.sh) behind it; "stop" stops both.
#   bash scripts/api.sh start|stop
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
run=${SAMM_RUN:-/tmp/samm-run}
port=${SAMM_PORT:-18080}
site=$top/SAMMAPI/src
mkdir -p "$run"

stop_api() {
  for pid in "$run/api.pid" "$run/licencias.pid" "$run/ia.pid"; do
    if [ -f "$pid" ]; then
      kill "$(cat "$pid")" 2>/dev/null || true
      rm -f "$pid"
    fi
  done
}

case "${1:-start}" in
  start)
    stop_api
    dotnet build "$site/SAMMAPI.csproj" -nologo -v q -clp:ErrorsOnly
    bash "$top/scripts/db.sh" start
    [ "$run/xsp4fix/xsp4.exe" -nt "$top/stubs/xsp4fix/patch.cs" ] || bash "$top/stubs/xsp4fix/build.sh" "$run/xsp4fix" >/dev/null
    mkdir -p "$run/sitio"
    # the mail server, the report server and the exchange-rate service: their stand-ins
    bash "$top/stubs/iniciar.sh" start >/dev/null
    # the vendor's licence server: its stand-in always refuses (port of setting urlApiQUAVAVAN)
    nohup python3 "$top/stubs/LicenciaServidor/licencia_servidor.py" "${SAMM_LIC_PORT:-18082}" \
      >"$run/licencias.log" 2>&1 </dev/null &
    echo $! >"$run/licencias.pid"
    # the AI service (setting urlApiIA): its stand-in classifies each case from the request
    nohup python3 "$top/stubs/ServicioIA/servicio_ia.py" "${SAMM_IA_PORT:-18084}" >"$run/ia.log" 2>&1 </dev/null &
    echo $! >"$run/ia.pid"
    cd "$site"
    MONO_PATH="$run/xsp4fix" MONO_IOMAP=all nohup mono "$run/xsp4fix/xsp4.exe" --nonstop \
      --address 127.0.0.1 --port "$port" --root "$site" >"$run/api.log" 2>&1 </dev/null &
    echo $! >"$run/api.pid"
    for _ in $(seq 1 300); do
      kill -0 "$(cat "$run/api.pid")" 2>/dev/null || { cat "$run/api.log"; exit 1; }
      curl -s -o /dev/null "http://127.0.0.1:$port/" && { echo "API on http://127.0.0.1:$port/ (log $run/api.log)"; exit 0; }
      sleep 0.1
    done
    echo "the API did not answer"; exit 1
    ;;
  stop)
    stop_api
    bash "$top/stubs/iniciar.sh" stop
    bash "$top/scripts/db.sh" stop
    ;;
esac
