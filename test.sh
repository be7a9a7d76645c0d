#!/bin/bash
# Builds every project listed in Enterprise.slnx and runs every test assembly under Mono on Xvfb.
# Last line: "N passed, N failed".
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Enterprise.slnx -m -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
dlls=$(ls tests/*/bin/Debug/*.Tests.dll 2>/dev/null)
[ -n "$dlls" ] || { echo "no test assemblies"; exit 1; }
mkdir -p TestResults
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe $dlls -nologo -noshadow -parallel none -xml TestResults/xunit.xml
rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
r = ET.parse("TestResults/xunit.xml").getroot()
p = sum(int(a.get("passed", 0)) for a in r.iter("assembly"))
f = sum(int(a.get("failed", 0)) + int(a.get("errors", 0)) for a in r.iter("assembly"))
print(f"{p} passed, {f} failed")
PY
exit $rc
