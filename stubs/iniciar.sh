#!/bin/bash
# Builds (mcs) and starts, or stops, the stand-ins of the mail server, the report server and the
# exchange-rate service in the background; pid and log files go to $SAMM_RUN/stubs.
#   bash stubs/iniciar.sh start [smtp_port] [reports_port] [rates_port] [rates_file]
#   bash stubs/iniciar.sh stop
# Defaults: SMTP 2525 (messages in $SAMM_RUN/correo), reports 18081 (files under $SAMM_RUN/sitio),
# rates 18085 (stubs/TasaCambio/tasas.txt).
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
run=${SAMM_RUN:-/tmp/samm-run}
out=$run/stubs
mkdir -p "$out"
newtonsoft=$(ls "$top"/SAMMAPI/src/bin/Newtonsoft.Json.dll)

stop_all() {
  for name in correo servidorreportes tasacambio; do
    [ -f "$out/$name.pid" ] && { kill "$(cat "$out/$name.pid")" 2>/dev/null || true; rm -f "$out/$name.pid"; }
  done
  return 0
}

start_one() {  # name folder args...
  local name=$1 dir=$2; shift 2
  mcs -nologo -out:"$out/$name.exe" -r:System.Xml.Linq -r:"$newtonsoft" "$top/stubs/$dir"/*.cs
  cp "$newtonsoft" "$out/"
  nohup mono "$out/$name.exe" "$@" >"$out/$name.log" 2>&1 </dev/null &
  echo $! >"$out/$name.pid"
}

case "${1:-start}" in
  start)
    stop_all
    start_one correo Correo "${2:-2525}" "$run/correo"
    start_one servidorreportes ServidorReportes "${3:-18081}" "$run/sitio"
    start_one tasacambio TasaCambio "${4:-18085}" "${5:-$top/stubs/TasaCambio/tasas.txt}"
    sleep 1; cat "$out"/*.log
    ;;
  stop) stop_all ;;
esac
