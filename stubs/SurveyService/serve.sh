#!/bin/bash
# Starts / stops the survey web-service stand-in (SurveyURL of 008's Survey):
# 127.0.0.1, port $SURVEYSERVICE_PORT (default 18474); the results sent are kept in stubs/SurveyService/run/results/.
# Usage: bash stubs/SurveyService/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${SURVEYSERVICE_PORT:-18474}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/SurveyService.exe ] || dotnet build SurveyService.vbproj >/dev/null || exit 1
    mkdir -p run/results
    nohup mono bin/SurveyService.exe "$PORT" run/results >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "SurveyService did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
