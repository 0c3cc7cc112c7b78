#!/usr/bin/env bash
# Starts AccessHost with a class and its calls (see README), with the stand-ins in stubs/ running, in a private
# network namespace (loopback only).
# Usage: bash start.sh ProgId [step] ...
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_BROWSER_ENGINE=webkit
if [ -z "${IN_TEST_NETNS:-}" ]; then
  [ -f AccessHost/bin/AccessHost.exe ] || dotnet build BackEnd.sln -nologo -v q -clp:ErrorsOnly || exit 1
  exec env IN_TEST_NETNS=1 unshare -n bash -c 'ip link set lo up && exec bash "$0" "$@"' "$0" "$@"
fi
trap 'for s in stubs/*/serve.sh; do [ -f "$s" ] && bash "$s" stop; done' EXIT
for s in stubs/*/serve.sh; do [ -f "$s" ] && bash "$s" start >&2; done
xvfb-run -a mono AccessHost/bin/AccessHost.exe "$@"
