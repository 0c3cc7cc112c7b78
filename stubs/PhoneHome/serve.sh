#!/bin/bash
# Starts / stops the installation-info web-service stand-in (cylerex.ashx of 008's CYLEREXWebServicesExchange):
# 127.0.0.1, port $PHONEHOME_PORT (default 18475); what it is sent is kept in stubs/PhoneHome/run/uploads/.
# Usage: bash stubs/PhoneHome/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${PHONEHOME_PORT:-18475}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/PhoneHome.exe ] || dotnet build PhoneHome.vbproj >/dev/null || exit 1
    mkdir -p run/uploads
    nohup mono bin/PhoneHome.exe "$PORT" run/uploads >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "PhoneHome did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
