#!/bin/bash
# Starts / stops the fleet sync server stand-in (the server 006's FleetClient posts to at the user
# setting SyncServerUrl): 127.0.0.1, port $SYNCSERVER_PORT (default 18480), users from users.txt
# beside this file; requests are logged in stubs/SyncServer/run/log.
# Usage: bash stubs/SyncServer/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${SYNCSERVER_PORT:-18480}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    if [ ! -f bin/SyncServer.exe ] || [ Program.vb -nt bin/SyncServer.exe ]; then dotnet build SyncServer.vbproj >/dev/null || exit 1; fi
    mkdir -p run
    nohup mono bin/SyncServer.exe "$PORT" users.txt >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do curl -s -o /dev/null http://127.0.0.1:$PORT/ && exit 0; sleep 0.1; done
    echo "SyncServer did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
