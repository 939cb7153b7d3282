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
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  [ -f "$dll" ] || continue
  name=$(basename "$dll" .dll)
  timeout 1200 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$dll" -noshadow -parallel none -xml "TestResults/$name.xml" || status=1
  [ -f "TestResults/$name.xml" ] || { echo "$name: no results (the runner ended early)"; lost=$((${lost:-0} + 1)); }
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
