#!/usr/bin/env bash
# Stand-in for SQL Server used for running and testing this code base: starts/stops the TDS server (SQLite inside).
#   bash stubs/SqlServer/run.sh start   build if needed, start in background, wait for the port, pid -> $SQLSTUB_PID
#   bash stubs/SqlServer/run.sh stop    kill the process whose pid is in the pid file
# Settings (environment): SQLSTUB_PORT (14330), SQLSTUB_SCHEMA (database/schema.sql), SQLSTUB_DATA (a script run after the
# schema, e.g. database/example.sql; empty: none), SQLSTUB_DB (empty: in-memory), SQLSTUB_PID (stubs/SqlServer/server.pid),
# SQLSTUB_LOG (stubs/SqlServer/server.log).
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
root="$(cd "$here/../.." && pwd)"
port="${SQLSTUB_PORT:-14330}"
schema="${SQLSTUB_SCHEMA:-$root/database/schema.sql}"
pidfile="${SQLSTUB_PID:-$here/server.pid}"
log="${SQLSTUB_LOG:-$here/server.log}"
dll="$here/bin/Release/net10.0/SqlServer.dll"

case "${1:-}" in
  start)
    if [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; then echo "already running (pid $(cat "$pidfile"))"; exit 0; fi
    if [ ! -f "$dll" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll")" ]; then
      dotnet build "$here/SqlServer.csproj" -c Release -nologo -v q >&2
    fi
    if [ -n "${SQLSTUB_DATA:-}" ]; then
      combined="$(mktemp)"; { cat "$schema"; printf '\nGO\n'; cat "$SQLSTUB_DATA"; } >"$combined"; schema="$combined"
    fi
    args=(--port "$port" --schema "$schema")
    [ -n "${SQLSTUB_DB:-}" ] && args+=(--db "$SQLSTUB_DB")
    nohup dotnet "$dll" "${args[@]}" >"$log" 2>&1 &
    echo $! >"$pidfile"
    trap '[ -z "${combined:-}" ] || rm -f "$combined"' EXIT
    for _ in $(seq 1 200); do
      if grep -q listening "$log" 2>/dev/null && (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then echo "SQL Server stand-in listening on 127.0.0.1:$port (pid $(cat "$pidfile"))"; exit 0; fi
      if ! kill -0 "$(cat "$pidfile")" 2>/dev/null; then cat "$log" >&2; echo "SQL Server stand-in failed to start" >&2; exit 1; fi
      sleep 0.1
    done
    echo "SQL Server stand-in did not open port $port" >&2; exit 1
    ;;
  stop)
    if [ -f "$pidfile" ]; then kill "$(cat "$pidfile")" 2>/dev/null || true; rm -f "$pidfile"; fi
    ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
