#!/usr/bin/env bash
# Builds the solution, then runs every test project under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build DataScience.sln -nologo -v q -clp:ErrorsOnly || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
# The display does not reset between its clients (a window opened during a reset fails; see README).
run() { timeout 900 xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" "$dll" -noshadow 2>&1; }
for dll in tests/*/bin/*.Tests.dll; do
  out=$(run); rc=$?
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  # A runner that died before its summary (a native crash of the GUI libraries at start), or whose virtual display
  # could not be opened, is run once more.
  if [ -z "$line" ] || echo "$out" | grep -q "Could not open display"; then echo "$out"; out=$(run); rc=$?; line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1); fi
  echo "$out"
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/'); f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  if [ -z "$line" ]; then failed=$((failed+1)); status=1; continue; fi
  passed=$((passed + t - f - s)); failed=$((failed + f + e))
  [ $rc -ne 0 ] && status=1
done
echo "$passed passed, $failed failed"
exit $status
