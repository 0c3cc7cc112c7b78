#!/usr/bin/env bash
# Starts AccessHost with a class and its calls (see README), with the stand-ins in stubs/ running.
# Usage: bash start.sh ProgId [step] ...
cd "$(dirname "$0")"
export MONO_IOMAP=all
[ -f AccessHost/bin/AccessHost.exe ] || dotnet build BackEnd.sln -nologo -v q -clp:ErrorsOnly || exit 1
trap 'for s in stubs/*/serve.sh; do [ -f "$s" ] && bash "$s" stop; done' EXIT
for s in stubs/*/serve.sh; do [ -f "$s" ] && bash "$s" start; done
xvfb-run -a mono AccessHost/bin/AccessHost.exe "$@"
