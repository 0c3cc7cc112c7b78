#!/usr/bin/env bash
# Starts / stops the SQL Server stand-in (see Program.vb): TDS on 127.0.0.1:14330 and the
# SQL Server Browser answer on UDP 1434 for the instance CYLAREN, so that both
# "Data Source=127.0.0.1,14330" and "<machine name>\cylaren" reach it.
# Data (one SQLite file per database) and the log of every batch and call: stubs/SqlServer/run/.
# Usage: bash stubs/SqlServer/serve.sh start|stop
set -e
here="$(cd "$(dirname "$0")" && pwd)"
run="$here/run"
port="${SQLSTANDIN_PORT:-14330}"
pidfile="$run/sqlserver.pid"
exe="$here/bin/SqlServer.exe"
mkdir -p "$run/data"

answers() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
running() { [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; }
stale() { [ ! -f "$exe" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$exe")" ]; }

stop() {
  if [ -f "$pidfile" ]; then
    kill "$(cat "$pidfile")" 2>/dev/null || true
    rm -f "$pidfile"
  fi
}

case "${1:-start}" in
  start)
    if running && answers && ! stale && [ ! "$exe" -nt "$pidfile" ]; then
      echo "SQL Server stand-in already running on 127.0.0.1,$port, log $run/sqlserver.log"
      exit 0
    fi
    stop
    if stale; then
      dotnet build "$here/SqlServer.vbproj" -nologo -v q >"$run/build.log" 2>&1 || { cat "$run/build.log"; exit 1; }
    fi
    [ -f "$run/sqlserver.log" ] && mv -f "$run/sqlserver.log" "$run/sqlserver.previous.log"
    nohup mono "$exe" "$port" "$run/data" "$run/sqlserver.log" CYLAREN >"$run/stdout.log" 2>&1 &
    echo $! >"$pidfile"
    for i in $(seq 1 100); do
      if answers; then
        echo "SQL Server stand-in on 127.0.0.1,$port (instance CYLAREN via UDP 1434), log $run/sqlserver.log"
        exit 0
      fi
      if ! running; then cat "$run/stdout.log"; exit 1; fi
      sleep 0.1
    done
    echo "SQL Server stand-in did not answer on port $port" >&2
    exit 1
    ;;
  stop)
    stop
    ;;
  *)
    echo "usage: $0 start|stop" >&2
    exit 2
    ;;
esac
