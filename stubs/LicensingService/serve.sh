#!/bin/bash
# Starts / stops the licensing web-service stand-in (Client.asmx of 005's client, used by 008's ObraVanInfo; refuses every request):
# 127.0.0.1, port $LICENSINGSERVICE_PORT (default 18473); requests are logged in stubs/LicensingService/run/requests/.
# Usage: bash stubs/LicensingService/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${LICENSINGSERVICE_PORT:-18473}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/LicensingService.exe ] || dotnet build LicensingService.vbproj >/dev/null || exit 1
    mkdir -p run/requests
    nohup mono bin/LicensingService.exe "$PORT" run/requests >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "LicensingService did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
