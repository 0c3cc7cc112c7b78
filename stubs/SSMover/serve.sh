#!/bin/bash
# Starts / stops the database mover web-service stand-in (SSMover client.asmx of 008's ObraVanInfo):
# 127.0.0.1, port $SSMOVER_PORT (default 18472); the tables uploaded are kept in stubs/SSMover/run/databases/.
# Usage: bash stubs/SSMover/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${SSMOVER_PORT:-18472}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/SSMover.exe ] || dotnet build SSMover.vbproj >/dev/null || exit 1
    mkdir -p run/databases
    nohup mono bin/SSMover.exe "$PORT" run/databases >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "SSMover did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
