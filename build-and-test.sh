#!/bin/bash
# Builds every part (All.slnx) and runs the xunit tests under mono.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build All.slnx -c Debug -nologo -v q
RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
cd tests/bin/Debug
set +e
mono "$RUNNER" Tests.dll -noshadow -xml results.xml "$@"
rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as E
a = E.parse("results.xml").getroot().find("assembly")
t, f, s = int(a.get("total") or 0), int(a.get("failed") or 0) + int(a.get("errors") or 0), int(a.get("skipped") or 0)
print(f"{t - f - s} passed, {f} failed, {s} skipped")
PY
exit $rc
