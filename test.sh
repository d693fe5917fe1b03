#!/usr/bin/env bash
# Builds every part and runs every test under Mono and Xvfb; ends with "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build CalsaFen.sln -c Debug -nologo -v quiet -clp:ErrorsOnly
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
assemblies=$(ls tests/*/bin/Debug/*.Tests.dll)
set +e
# -noreset: the display stays up between the starts, so a test that opens it in between is not refused.
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" $assemblies -noshadow -nologo -xml TestResults.xml | tee TestResults.log
status=${PIPESTATUS[0]}
set -e
python3 - <<'PY'
import xml.etree.ElementTree as ET
t = ET.parse("TestResults.xml").getroot()
p = sum(int(a.get("passed", 0)) for a in t.iter("assembly"))
f = sum(int(a.get("failed", 0)) + int(a.get("errors", 0) or 0) for a in t.iter("assembly"))
print(f"{p} passed, {f} failed")
PY
exit $status
