#!/bin/bash
# Starts / stops the SMS web-service stand-in (ClientMessage.asmx of 008's ObraVanInfo):
# 127.0.0.1, port $SMSSERVICE_PORT (default 18471); each message sent is kept in stubs/SmsService/run/messages/.
# Usage: bash stubs/SmsService/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${SMSSERVICE_PORT:-18471}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/SmsService.exe ] || dotnet build SmsService.vbproj >/dev/null || exit 1
    mkdir -p run/messages
    nohup mono bin/SmsService.exe "$PORT" run/messages >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "SmsService did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
