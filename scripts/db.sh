#!/usr/bin/env bash
# The database for local runs and CI: MariaDB, and in front of it the SQL Server stand-in
# (stubs/SqlServerStandin, used because SQL Server can't be had here).
#
#   scripts/db.sh start   start MariaDB (initialising its data folder once), load db/*.sql into
#                         database samm, build and start the stand-in; waits until both answer
#   scripts/db.sh load    drop and create samm and load db/*.sql again (MariaDB must be running)
#   scripts/db.sh stop    stop the stand-in and MariaDB
#
# Nothing is installed here (.ci/run installs the Debian packages mariadb-server, dotnet, mono).
# Settings: SAMM_RUN (default /tmp/samm-run), SAMM_MARIADB_PORT (13306), SAMM_SQL_PORT (14330).
# The program connects with:
#   Data Source=127.0.0.1,14330;Initial Catalog=samm;User ID=samm;Password=samm;Encrypt=false
set -euo pipefail

ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=${SAMM_RUN:-/tmp/samm-run}
MARIADB_PORT=${SAMM_MARIADB_PORT:-13306}
SQL_PORT=${SAMM_SQL_PORT:-14330}
DATA=$RUN/mariadb
SOCK=$RUN/mariadb.sock
MARIADB_PID=$RUN/mariadb.pid
STANDIN_PID=$RUN/standin.pid
STANDIN_LOG=$RUN/standin.log
STANDIN_DIR=$ROOT/stubs/SqlServerStandin
DB_NAME=samm

# Server options; sql_mode is loose (no STRICT_TRANS_TABLES, no ONLY_FULL_GROUP_BY) and keeps
# backslashes literal in strings, as T-SQL does. Table names are case-insensitive.
MARIADB_OPTS=(
  --no-defaults
  --datadir="$DATA" --socket="$SOCK" --port="$MARIADB_PORT" --bind-address=127.0.0.1 --user=root
  --pid-file="$MARIADB_PID" --log-error="$RUN/mariadb.err"
  --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci
  --lower-case-table-names=1
  --sql-mode=NO_ENGINE_SUBSTITUTION,NO_BACKSLASH_ESCAPES
  --skip-name-resolve --max-connections=500 --innodb-flush-log-at-trx-commit=2
)

log() { echo "db.sh: $*" >&2; }

client() { mariadb --no-defaults --protocol=socket --socket="$SOCK" -uroot --default-character-set=utf8mb4 "$@"; }

alive() { [[ -f $1 ]] && kill -0 "$(cat "$1")" 2>/dev/null; }

mariadb_up() { mariadb-admin --no-defaults --protocol=socket --socket="$SOCK" -uroot ping >/dev/null 2>&1; }

port_up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

start_mariadb() {
  mkdir -p "$RUN"
  if mariadb_up; then log "MariaDB already running"; return; fi
  if port_up "$MARIADB_PORT"; then log "port $MARIADB_PORT is already in use (set SAMM_MARIADB_PORT)"; exit 1; fi
  if [[ ! -d $DATA/mysql ]]; then
    log "initialising $DATA"
    mkdir -p "$DATA"
    mariadb-install-db --no-defaults --datadir="$DATA" --user=root --lower-case-table-names=1 \
      --auth-root-authentication-method=normal --skip-test-db >"$RUN/mariadb-install.log" 2>&1 \
      || { cat "$RUN/mariadb-install.log" >&2; exit 1; }
  fi
  log "starting MariaDB on 127.0.0.1:$MARIADB_PORT"
  setsid mariadbd "${MARIADB_OPTS[@]}" >/dev/null 2>&1 < /dev/null &
  for _ in $(seq 1 120); do
    mariadb_up && return
    sleep 0.5
  done
  log "MariaDB did not answer; see $RUN/mariadb.err"
  tail -n 20 "$RUN/mariadb.err" >&2 || true
  exit 1
}

load_db() {
  mariadb_up || { log "MariaDB is not running (scripts/db.sh start)"; exit 1; }
  log "loading db/*.sql into $DB_NAME"
  client -e "DROP DATABASE IF EXISTS \`$DB_NAME\`; CREATE DATABASE \`$DB_NAME\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
  local f
  while IFS= read -r f; do
    [[ -n $f ]] || continue
    client "$DB_NAME" < "$f" || { log "failed loading $f"; exit 1; }
  done < <(find "$ROOT/db" -maxdepth 1 -name '*.sql' | LC_ALL=C sort)
}

stop_standin() {
  if alive "$STANDIN_PID"; then
    local pid; pid=$(cat "$STANDIN_PID")
    kill "$pid" 2>/dev/null || true
    for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
  fi
  rm -f "$STANDIN_PID"
}

start_standin() {
  stop_standin
  if port_up "$SQL_PORT"; then log "port $SQL_PORT is already in use (set SAMM_SQL_PORT)"; exit 1; fi
  log "building the SQL Server stand-in"
  dotnet build "$STANDIN_DIR/SqlServerStandin.csproj" -c Release -nologo -v q -clp:ErrorsOnly >"$RUN/standin-build.log" 2>&1 \
    || { cat "$RUN/standin-build.log" >&2; exit 1; }
  local dll=$STANDIN_DIR/bin/Release/net10.0/SqlServerStandin.dll
  log "starting the stand-in on 127.0.0.1:$SQL_PORT"
  setsid dotnet "$dll" --port "$SQL_PORT" \
    --backend "Server=$SOCK;Protocol=Unix;User ID=root;Password=;Database=$DB_NAME;Pooling=true;Maximum Pool Size=200" \
    ${SAMM_SQL_TRACE:+--trace} >>"$STANDIN_LOG" 2>&1 < /dev/null &
  echo $! > "$STANDIN_PID"
  for _ in $(seq 1 100); do
    alive "$STANDIN_PID" || break
    port_up "$SQL_PORT" && return
    sleep 0.2
  done
  log "the stand-in did not answer; see $STANDIN_LOG"
  tail -n 20 "$STANDIN_LOG" >&2 || true
  exit 1
}

stop_mariadb() {
  if mariadb_up; then
    mariadb-admin --no-defaults --protocol=socket --socket="$SOCK" -uroot shutdown >/dev/null 2>&1 || true
  fi
  if alive "$MARIADB_PID"; then
    local pid; pid=$(cat "$MARIADB_PID")
    for _ in $(seq 1 100); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
    kill "$pid" 2>/dev/null || true
  fi
}

case "${1:-}" in
  start) start_mariadb; load_db; start_standin; log "ready: Data Source=127.0.0.1,$SQL_PORT;Initial Catalog=$DB_NAME" ;;
  load) load_db ;;
  stop) stop_standin; stop_mariadb; log "stopped" ;;
  *) echo "usage: $0 start|stop|load" >&2; exit 2 ;;
esac
