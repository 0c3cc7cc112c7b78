#!/bin/bash
# Starts / stops the QBO web service stand-in (see Program.vb): 127.0.0.1, port $QBOWEB_PORT (default 18462),
# serving the companies of the Intuit SDK stand-in's store in $QBO_COMPANY_STORE (default stubs/QboWeb/run/store).
# The code reaches it through the user setting QboWebBaseUrl = http://127.0.0.1:18462.
# Usage: bash stubs/QboWeb/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${QBOWEB_PORT:-18462}
STORE=${QBO_COMPANY_STORE:-run/store}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/QboWeb.exe ] || dotnet build QboWeb.vbproj >/dev/null || exit 1
    mkdir -p run "$STORE"
    nohup mono bin/QboWeb.exe "$PORT" "$STORE" >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "QboWeb did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
