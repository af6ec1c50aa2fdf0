#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server (not the real product): starts PostgreSQL and the TDS stand-in in front of it,
# then makes the test database empty and runs db/*.sql into it.
#
#   stubs/SqlServer/start.sh          start (or restart) everything, then set up the database
#   stubs/SqlServer/start.sh stop     stop the stand-in (PostgreSQL, maybe shared, keeps running)
#   stubs/SqlServer/start.sh stop-all stop the stand-in and the private PostgreSQL cluster
#   stubs/SqlServer/start.sh serve    start without running the setup (database left as it is)
#
# Settings (environment):
#   FNX_SQL_PORT      TDS port on 127.0.0.1            (default 14330)
#   FNX_SQL_DATABASE  database made by the setup       (default FNXTEST)
#   FNX_PG_PORT       port of the private PostgreSQL   (default 55432)
#   FNX_PG_DIR        folder of the private cluster    (default /tmp/fnx-pg)
#   FNX_SQL_RUN       folder for build, pid and log    (default /tmp/fnx-sql)
set -euo pipefail

HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
REPO="$(cd "$HERE/../.." && pwd)"
SQL_PORT="${FNX_SQL_PORT:-14330}"
DATABASE="${FNX_SQL_DATABASE:-FNXTEST}"
PG_PORT="${FNX_PG_PORT:-55432}"
PG_DIR="${FNX_PG_DIR:-/tmp/fnx-pg}"
RUN="${FNX_SQL_RUN:-/tmp/fnx-sql}"
ACTION="${1:-start}"
export DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_SKIP_FIRST_TIME_EXPERIENCE=1

mkdir -p "$RUN"
exec 9>"$RUN/start.lock"
flock -w 60 9 || echo "[sql-stand-in] $RUN/start.lock still held after 60 s (an old stand-in may hold it); going on" >&2

log() { echo "[sql-stand-in] $*"; }

pg_bin() { ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1; }

as_pg() {
    # PostgreSQL refuses to run as root: run its tools as the postgres user then.
    if [ "$(id -u)" = 0 ]; then
        runuser -u postgres -- "$@"
    else
        "$@"
    fi
}

stop_server() {
    if [ -f "$RUN/server.pid" ]; then
        local pid
        pid="$(cat "$RUN/server.pid")"
        # only a stand-in of ours (the pid may have been reused since)
        if kill -0 "$pid" 2>/dev/null && tr '\0' ' ' <"/proc/$pid/cmdline" 2>/dev/null | grep -q "SqlServerStandIn.dll serve"; then
            log "stopping stand-in (pid $pid)"
            kill "$pid" 2>/dev/null || true
            for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
            kill -9 "$pid" 2>/dev/null || true
        fi
        rm -f "$RUN/server.pid"
    fi
}

if [ "$ACTION" = stop ] || [ "$ACTION" = stop-all ]; then
    stop_server
    [ "$ACTION" = stop-all ] || exit 0
    BIN="$(pg_bin)"
    if [ -n "$BIN" ] && [ -f "$PG_DIR/data/PG_VERSION" ]; then
        as_pg "$BIN/pg_ctl" -D "$PG_DIR/data" -m fast stop || true
    fi
    exit 0
fi

# 1. PostgreSQL binaries
BIN="$(pg_bin)"
if [ -z "$BIN" ] || [ ! -x "$BIN/initdb" ]; then
    if [ "$(id -u)" != 0 ]; then
        echo "PostgreSQL is not installed and this is not root: apt-get install postgresql first" >&2
        exit 1
    fi
    log "installing PostgreSQL"
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -qq
    apt-get install -y -qq postgresql postgresql-contrib >/dev/null
    BIN="$(pg_bin)"
fi
if [ "$(id -u)" = 0 ] && ! id postgres >/dev/null 2>&1; then
    useradd --system --home-dir "$PG_DIR" --shell /bin/bash postgres
fi

# 2. A private cluster on 127.0.0.1:$PG_PORT (trust authentication, user postgres)
mkdir -p "$PG_DIR"
[ "$(id -u)" = 0 ] && chown postgres "$PG_DIR"
if [ ! -f "$PG_DIR/data/PG_VERSION" ]; then
    log "creating PostgreSQL cluster in $PG_DIR/data"
    as_pg "$BIN/initdb" -D "$PG_DIR/data" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >"$PG_DIR/initdb.log" 2>&1 ||
        { cat "$PG_DIR/initdb.log" >&2; exit 1; }
fi
if ! as_pg "$BIN/pg_ctl" -D "$PG_DIR/data" status >/dev/null 2>&1; then
    log "starting PostgreSQL on 127.0.0.1:$PG_PORT"
    as_pg "$BIN/pg_ctl" -D "$PG_DIR/data" -l "$PG_DIR/postgres.log" -w -t 60 \
        -o "-p $PG_PORT -c listen_addresses=127.0.0.1 -k $PG_DIR -c max_connections=300 -c fsync=off" start >/dev/null 9>&- ||
        { tail -20 "$PG_DIR/postgres.log" >&2; exit 1; }
fi

# 3. Build the stand-in
log "building the stand-in"
# (from a copy under $RUN, so that several runs with their own FNX_SQL_RUN never share obj/ and the tree stays clean)
mkdir -p "$RUN/src"
rm -f "$RUN/src/"*.vb
cp "$HERE/"*.vb "$HERE/SqlServerStandIn.vbproj" "$RUN/src/"
dotnet build "$RUN/src/SqlServerStandIn.vbproj" -c Release -o "$RUN/bin" -nologo -v q >"$RUN/build.log" 2>&1 ||
    { grep -E "error|Error" "$RUN/build.log" >&2 || cat "$RUN/build.log" >&2; exit 1; }

# 4. (Re)start it in the background
stop_server
if (exec 3<>"/dev/tcp/127.0.0.1/$SQL_PORT") 2>/dev/null; then
    echo "port $SQL_PORT is taken by another process (another stand-in with another FNX_SQL_RUN?); set FNX_SQL_PORT" >&2
    exit 1
fi
log "starting the stand-in on 127.0.0.1:$SQL_PORT (log $RUN/server.log)"
FNX_PG_CONNECTION="Host=127.0.0.1;Port=$PG_PORT;Username=postgres;Password=postgres" \
    nohup dotnet "$RUN/bin/SqlServerStandIn.dll" serve --port "$SQL_PORT" >"$RUN/server.log" 2>&1 </dev/null 9>&- &
echo $! >"$RUN/server.pid"
for _ in $(seq 1 300); do
    if (exec 3<>"/dev/tcp/127.0.0.1/$SQL_PORT") 2>/dev/null; then break; fi
    if ! kill -0 "$(cat "$RUN/server.pid")" 2>/dev/null; then
        echo "the stand-in exited:" >&2; cat "$RUN/server.log" >&2; exit 1
    fi
    sleep 0.2
done
(exec 3<>"/dev/tcp/127.0.0.1/$SQL_PORT") 2>/dev/null || { echo "the stand-in does not accept connections" >&2; exit 1; }

# 5. Setup: empty database + db/*.sql
if [ "$ACTION" != serve ]; then
    dotnet "$RUN/bin/SqlServerStandIn.dll" setup --port "$SQL_PORT" --database "$DATABASE" --scripts "$REPO/db"
fi
log "ready: Data Source=127.0.0.1,$SQL_PORT;Initial Catalog=$DATABASE;User Id=sa;Password=x"
