#!/bin/bash
# Starts / stops the log upload service stand-in (UploadZipFile.ashx of 008's UploadFiles):
# 127.0.0.1, port $UPLOADSERVICE_PORT (default 18482); each zip received is kept in stubs/UploadService/run/uploads/.
# Usage: bash stubs/UploadService/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${UPLOADSERVICE_PORT:-18482}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/UploadService.exe ] || dotnet build UploadService.vbproj >/dev/null || exit 1
    rm -rf run/uploads; mkdir -p run/uploads
    nohup mono bin/UploadService.exe "$PORT" run/uploads >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do curl -s -o /dev/null http://127.0.0.1:$PORT/ && exit 0; sleep 0.1; done
    echo "UploadService did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
