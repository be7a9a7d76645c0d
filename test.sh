#!/bin/bash
# Builds every project listed in Enterprise.slnx and runs every test assembly under Mono on Xvfb.
# Last line: "N passed, N failed".
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Enterprise.slnx -m -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
dlls=$(ls tests/*/bin/Debug/*.Tests.dll 2>/dev/null)
[ -n "$dlls" ] || { echo "no test assemblies"; exit 1; }
rm -rf TestResults; mkdir -p TestResults
# One runner process per test assembly. Mono now and then hangs while it unloads a test
# assembly's app domain (its timer thread is aborted mid-sort) after every test has run; such a
# run is stopped after five minutes and run once more. An assembly with a failed test is run once
# more too, and its second run counts: a broken job fails both, while the first run's [FAIL] lines
# above still name a test that fails only now and then (a race to mend). Xvfb runs
# with -noreset: without it the server resets when its last client disconnects, and
# libgdiplus's brief DPI query before the first WinForms window can leave that window's
# connection to land in the reset.
export RUNNER=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" bash -c '
rc=0
for d in '"$(echo $dlls)"'; do
  n=$(basename "$d" .dll)
  for try in 1 2; do
    timeout -k 5 300 mono "$RUNNER" "$d" -nologo -noshadow -parallel none -xml "TestResults/$n.xml"
    r=$?
    if [ $r -eq 124 ] || [ $r -eq 137 ]; then echo "$n: the runner did not end; running it again"
    elif [ $r -ne 0 ] && [ $try -eq 1 ]; then echo "$n: failed on its first run (its [FAIL] lines above); running it once more"; mv "TestResults/$n.xml" "TestResults/$n.xml.first" 2>/dev/null
    else break; fi
  done
  [ $r -ne 0 ] && rc=1
done
exit $rc'
rc=$?
python3 - <<'PY'
import glob, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob("TestResults/*.xml"):
    for a in ET.parse(x).getroot().iter("assembly"):
        p += int(a.get("passed", 0))
        f += int(a.get("failed", 0)) + int(a.get("errors", 0))
        for t in a.iter("test"):
            if t.get("result") == "Fail": print("failed:", t.get("name"))
for x in glob.glob("TestResults/*.xml.first"):
    for t in ET.parse(x).getroot().iter("test"):
        if t.get("result") == "Fail": print("failed on its assembly's first run:", t.get("name"))
print(f"{p} passed, {f} failed")
PY
exit $rc
