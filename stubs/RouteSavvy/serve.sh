#!/bin/bash
# Starts / stops the RouteSavvy optimiser stand-in (SOAP, both services on any path) for 008's route optimisation:
# 127.0.0.1, port $ROUTESAVVY_PORT (default 18484); it answers the AppId $ROUTESAVVY_KEY (default
# routesavvy-stand-in-key) only. The code reaches it through the user settings RSRealRoadUrl, RSUrl and RSKey.
# Usage: bash stubs/RouteSavvy/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${ROUTESAVVY_PORT:-18484}
KEY=${ROUTESAVVY_KEY:-routesavvy-stand-in-key}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/RouteSavvy.exe ] || dotnet build RouteSavvy.vbproj >/dev/null || exit 1
    mkdir -p run
    nohup mono bin/RouteSavvy.exe "$PORT" "$KEY" >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "RouteSavvy did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
