#!/usr/bin/env bash
# Builds every part and runs all the tests under Mono, with the stand-ins in stubs/ started first.
# The stand-ins and tests run in a private network namespace (loopback only): no test reaches past this machine.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_BROWSER_ENGINE=webkit
if [ -z "${IN_TEST_NETNS:-}" ]; then
  dotnet build BackEnd.sln -nologo -v q -clp:ErrorsOnly || exit 1
  exec env IN_TEST_NETNS=1 unshare -n bash -c 'ip link set lo up && exec bash "$0"' "$0"
fi
trap 'for s in stubs/*/serve.sh; do [ -f "$s" ] && bash "$s" stop; done' EXIT
for s in stubs/*/serve.sh; do
  [ -f "$s" ] || continue
  bash "$s" start || { echo "stand-in $s did not start"; exit 1; }
done
XUNIT="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0; failed=0; failures=""
for dll in tests/*.Tests/bin/*.Tests.dll; do
  log=$(mktemp)
  timeout 1500 xvfb-run -a mono "$XUNIT" "$dll" -noshadow -verbose >"$log" 2>&1 & pid=$!
  # Mono may hang unloading the test domain after the last test (its timer thread aborted): once the tests
  # have finished, it gets a minute to print its summary, and is then stopped.
  waited=0
  while kill -0 $pid 2>/dev/null; do
    sleep 1
    grep -q "^  Finished: " "$log" && waited=$((waited + 1))
    if [ $waited -ge 60 ]; then pkill -P $pid; pkill -f "$XUNIT $dll"; fi
  done
  wait $pid; rc=$?
  out=$(cat "$log"); rm -f "$log"
  echo "$out"
  # the failing tests and their messages are repeated at the end, where a shortened log still shows them
  fails_out=$(echo "$out" | grep -A4 "\[FAIL\]") && failures+="$fails_out"$'\n'
  line=$(echo "$out" | grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" | tail -1)
  if [ -z "$line" ] && echo "$out" | grep -q "^  Finished: "; then
    # no summary after all tests finished: counted from the test lines
    line="Total: $(echo "$out" | grep -c "\[FINISHED\]"), Errors: 0, Failed: $(echo "$out" | grep -c "\[FAIL\]"), Skipped: 0"
    echo "$dll: the runner hung after its tests finished; $line"; rc=0
  fi
  if [ -z "$line" ]; then echo "no summary from $dll"; failures+="no summary from $dll"$'\n'; failed=$((failed + 1)); continue; fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  fails=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - fails - skipped)); failed=$((failed + fails + errors))
  [ $rc -ne 0 ] && [ $((fails + errors)) -eq 0 ] && failed=$((failed + 1))
done
[ -n "$failures" ] && printf '=== FAILURES ===\n%s' "$failures"
echo "$passed passed, $failed failed"
[ $failed -eq 0 ]
