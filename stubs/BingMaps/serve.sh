#!/bin/bash
# Starts / stops the Bing Maps REST stand-in (geocoding, routes, static map images for 008's maps):
# 127.0.0.1, port $BINGMAPS_PORT (default 18483); it answers the key $BINGMAPS_KEY (default bing-stand-in-key) only,
# and geocodes from addresses.tsv. The code reaches it through the user settings BingRestUrl and BingKey (and, for
# the address certification lookups, GoogleGeocodeUrl/GoogleGeocodeKey and USPSVerifyUrl/USPSUserId).
# Usage: bash stubs/BingMaps/serve.sh start|stop
cd "$(dirname "$0")"
PORT=${BINGMAPS_PORT:-18483}
KEY=${BINGMAPS_KEY:-bing-stand-in-key}
case "$1" in
start)
    if [ -f run/pid ] && kill -0 "$(cat run/pid)" 2>/dev/null; then exit 0; fi
    [ -f bin/BingMaps.exe ] || dotnet build BingMaps.vbproj >/dev/null || exit 1
    mkdir -p run
    nohup mono bin/BingMaps.exe "$PORT" "$KEY" addresses.tsv >run/log 2>&1 &
    echo $! >run/pid
    for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.1; done
    echo "BingMaps did not start" >&2; exit 1 ;;
stop)
    [ -f run/pid ] && kill "$(cat run/pid)" 2>/dev/null; rm -f run/pid; exit 0 ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
