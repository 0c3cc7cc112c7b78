#!/bin/bash
# Starts / stops the NetworkCar GPS web-service stand-in (GpsInfo of 008's NetworkFleet):
# 127.0.0.1, port $GPSINFO_PORT (default 18481); positions are given by POST /positions (CSV, see Program.vb).
# Usage: bash stubs/GpsInfo/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${GPSINFO_PORT:-18481}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/GpsInfo.exe ] || dotnet build GpsInfo.vbproj >/dev/null || exit 1
    mkdir -p run
    nohup mono bin/GpsInfo.exe "$PORT" >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do curl -s -o /dev/null http://127.0.0.1:$PORT/ && exit 0; sleep 0.1; done
    echo "GpsInfo did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
