#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono (with Xvfb for the forms).
# Last line: "N passed, N failed"; exits non-zero on any build or test failure.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build DRADEVIO.sln -nologo -v:q -clp:NoSummary || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
mkdir -p TestResults
rm -f TestResults/*.xml
status=0
# Runs one test assembly; Mono can hang at exit after the runner has written its results: give it 30 s, then stop it.
run_assembly() {
  setsid timeout 120 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$1" -noshadow -parallel none -xml "$2" &
  local pid=$! waited=0
  while kill -0 $pid 2>/dev/null && [ $waited -lt 30 ]; do
    sleep 1
    [ -f "$2" ] && waited=$((waited + 1))
  done
  if kill -0 $pid 2>/dev/null; then
    echo "$(basename "$1"): the runner did not exit after writing its results; stopped"
    kill -- -$pid 2>/dev/null; wait $pid
  else
    wait $pid
  fi
}
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  [ -f "$dll" ] || continue
  xml="TestResults/$(basename "$dll" .dll).xml"
  run_assembly "$dll" "$xml"
  for again in 1 2; do
    [ -f "$xml" ] && break
    # the runner died or hung before writing any result (seen: Mono crashing or hanging as it unloads
    # the tests after the last one finished): run it again, at most twice
    echo "$(basename "$dll"): no results (the runner ended early); running it again"
    run_assembly "$dll" "$xml"
  done
  [ -f "$xml" ] || { echo "$(basename "$dll"): no results again"; lost=$((${lost:-0} + 1)); }
done
LOST=${lost:-0} python3 - <<'PY' || status=1
import glob, os, sys
import xml.etree.ElementTree as ET
p, f = 0, int(os.environ["LOST"])
for x in glob.glob('TestResults/*.xml'):
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
print(f"{p} passed, {f} failed")
sys.exit(1 if f or not p else 0)
PY
exit $status
