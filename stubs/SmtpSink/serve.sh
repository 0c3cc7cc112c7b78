#!/bin/bash
# Starts / stops the SMTP stand-in (stands in for the mail server of 008's CYLEREXEmail):
# 127.0.0.1, port $SMTPSINK_PORT (default 2525); each message received is kept in stubs/SmtpSink/run/mail/.
# Usage: bash stubs/SmtpSink/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${SMTPSINK_PORT:-2525}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/SmtpSink.exe ] || dotnet build SmtpSink.vbproj >/dev/null || exit 1
    mkdir -p run/mail
    nohup mono bin/SmtpSink.exe "$PORT" run/mail >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "SmtpSink did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
